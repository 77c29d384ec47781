/*
 * Helpers shared by the ZentaLix tests: a main window opened over a given settings file (the real
 * i-lastdata.json beside the program, here the test output folder), a wait that keeps the UI
 * thread's timers running, the windows the program opened, and simulated clicks, keys and wheel.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Text;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Headless;
using Avalonia.Input;
using Avalonia.Interactivity;
using Avalonia.Threading;
using ZentaLix.Services;
using ZentaLix.Views;

namespace ZentaLix.Tests;

internal static class Ui
{
    /// <summary>Every window shown since the last Main call, in the order they opened.</summary>
    internal static readonly List<Window> Opened = new();
    private static bool _hooked;

    internal static string SettingsFile => Path.Combine(AppContext.BaseDirectory, "i-lastdata.json");
    internal static TimerSettingsManager Saved => new(SettingsFile);

    /// <summary>Closes what earlier tests left open, writes the settings file (null: none, keep: as it is) and opens the main window.</summary>
    internal static MainWindow Main(string? json = "{}", bool keep = false)
    {
        if (!_hooked)
        {
            Window.WindowOpenedEvent.AddClassHandler<Window>((w, _) => Opened.Add(w));
            _hooked = true;
        }
        foreach (var w in Opened.ToList()) w.Close();
        Opened.Clear();
        if (!keep)
        {
            if (json == null) File.Delete(SettingsFile);
            else File.WriteAllText(SettingsFile, json);
        }
        var main = new MainWindow();
        main.Show();
        Wait(50);
        return main;
    }

    /// <summary>Runs the UI thread (timers included) for the given time.</summary>
    internal static void Wait(int ms)
    {
        var frame = new DispatcherFrame();
        DispatcherTimer.RunOnce(() => frame.Continue = false, TimeSpan.FromMilliseconds(ms));
        Dispatcher.UIThread.PushFrame(frame);
    }

    internal static bool Until(Func<bool> done, int ms = 5000)
    {
        var end = DateTime.UtcNow.AddMilliseconds(ms);
        while (!done() && DateTime.UtcNow < end) Wait(20);
        return done();
    }

    /// <summary>Waits for a window of type T (and with the title, when given) to open.</summary>
    internal static T WaitFor<T>(Func<T, bool>? match = null) where T : Window
    {
        T? found = null;
        Until(() => (found = Opened.OfType<T>().LastOrDefault(w => w.IsVisible && (match?.Invoke(w) ?? true))) != null);
        return found ?? throw new TimeoutException(typeof(T).Name + " did not open");
    }

    internal static string Message(MessageDialog d) => d.FindControl<TextBlock>("LblMessage")!.Text ?? "";

    internal static void Click(Control c) => c.RaiseEvent(new RoutedEventArgs(Button.ClickEvent));

    internal static Point Centre(Control c, Window w) =>
        c.TranslatePoint(new Point(c.Bounds.Width / 2, c.Bounds.Height / 2), w) ?? throw new InvalidOperationException();

    internal static void Wheel(Window w, Control c, double dy, RawInputModifiers mods = RawInputModifiers.None) =>
        w.MouseWheel(Centre(c, w), new Vector(0, dy), mods);

    internal static void LeftClick(Window w, Control c, RawInputModifiers mods = RawInputModifiers.None)
    {
        var p = Centre(c, w);
        w.MouseDown(p, MouseButton.Left, mods);
        w.MouseUp(p, MouseButton.Left, mods);
    }

    internal static void Key(Window w, Key key, RawInputModifiers mods = RawInputModifiers.None)
    {
        w.KeyPress(key, mods, PhysicalKey.None, null);
        w.KeyRelease(key, mods, PhysicalKey.None, null);
    }

    internal static T Field<T>(object o, string name) =>
        (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance)!.GetValue(o)!;

    internal static void SetField(object o, string name, object? value) =>
        o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance)!.SetValue(o, value);

    internal static TimeSpan Time(string? text) => TimeSpan.Parse(text!);

    /// <summary>The display window the main window opened, or null.</summary>
    internal static DisplayWindow? Display(MainWindow w) => Field<DisplayWindow?>(w, "_kijelzoForm");

    /// <summary>A one-sheet .xlsx: the worksheet part alone, cells as inline strings, "#0.5" as a number.</summary>
    internal static string Xlsx(string name, params string[][] rows)
    {
        var sb = new StringBuilder("<worksheet xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\"><sheetData>");
        for (int r = 0; r < rows.Length; r++)
        {
            sb.Append($"<row r=\"{r + 1}\">");
            for (int c = 0; c < rows[r].Length; c++)
            {
                string cell = rows[r][c], at = $"{(char)('A' + c)}{r + 1}";
                sb.Append(cell.StartsWith('#')
                    ? $"<c r=\"{at}\"><v>{cell[1..]}</v></c>"
                    : $"<c r=\"{at}\" t=\"inlineStr\"><is><t>{cell}</t></is></c>");
            }
            sb.Append("</row>");
        }
        sb.Append("</sheetData></worksheet>");
        string path = Path.Combine(AppContext.BaseDirectory, name);
        File.Delete(path);
        using (var zip = ZipFile.Open(path, ZipArchiveMode.Create))
        using (var s = new StreamWriter(zip.CreateEntry("xl/worksheets/sheet1.xml").Open()))
            s.Write(sb.ToString());
        return path;
    }
}
