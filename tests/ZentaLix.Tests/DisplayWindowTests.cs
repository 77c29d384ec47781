/*
 * The second display as the main window opens it, then the rules it rests on: moving and
 * saving the time's position, the background image refresh, flashing at the end of a countdown,
 * the message bar's flash modes and switching the language of the open windows.
 */
using System;
using System.IO;
using System.Linq;
using Avalonia;
using Avalonia.Controls;
using Avalonia.Headless;
using Avalonia.Headless.XUnit;
using Avalonia.Input;
using Avalonia.Layout;
using Avalonia.Media;
using Xunit;
using ZentaLix.Services;
using ZentaLix.Views;

namespace ZentaLix.Tests;

/// <summary>
/// Each test opens the main window through Ui.Main with the given settings JSON and reaches the
/// second display through KijelzoButton, as a user would.
/// </summary>
public class DisplayWindowTests
{
    [AvaloniaFact]
    public void Display_OpensFullScreenAndShowsTheRunningTimeAsSet()
    {
        // The stored font size 90 is expected on screen as 120, that is 90 × 4/3, and the ARGB
        // values -65536 and -16776961 as red text on a blue background.
        var w = Ui.Main("""{"Timer":{"FontFamily":"Arial","FontSize":90,"ColorArgb":-65536,"XPosition":100,"YPosition":50,"PictureBoxBackColor":-16776961}}""");
        Ui.Click(w.KijelzoButton);
        var d = Ui.Display(w)!;
        Assert.True(d.IsVisible);
        Assert.Equal(WindowState.FullScreen, d.WindowState);
        Assert.Equal("Display off", w.KijelzoButton.Content);
        Assert.Equal(120, d.LabelTimer.FontSize); // 90 pt
        Assert.Equal("Arial", d.LabelTimer.FontFamily.Name);
        Assert.Equal(Colors.Red, ((ISolidColorBrush)d.LabelTimer.Foreground!).Color);
        Assert.Equal(Colors.Blue, ((ISolidColorBrush)d.Background!).Color);
        Assert.Equal(new Point(100, 50), d.LabelPosition);

        // Three seconds are set and started, and the display label must pass through 00:00:01, so
        // it follows the running time.
        w.TimerSpeed_adat = 1000;
        Ui.Click(w.ButtonSSInc); Ui.Click(w.ButtonSSInc); Ui.Click(w.ButtonSSInc);
        Ui.Click(w.ButtonStartTimer);
        Assert.True(Ui.Until(() => d.LabelTimer.Text == "00:00:01"));

        // A second click closes the display: Ui.Display then finds none, and the button text flips
        // back.
        Ui.Click(w.KijelzoButton);
        Assert.False(d.IsVisible);
        Assert.Null(Ui.Display(w));
        Assert.Equal("Display on", w.KijelzoButton.Content);
    }

    [AvaloniaFact]
    public void Display_DragTurnsCentringOffAndArrowKeysMoveAndSaveThePosition()
    {
        var w = Ui.Main("""{"Timer":{"AlignCentre":true}}""");
        Ui.Click(w.KijelzoButton);
        var d = Ui.Display(w)!;
        Ui.Wait(50);
        Assert.Equal(HorizontalAlignment.Center, d.LabelTimer.HorizontalAlignment);
        // The drag starts from the label's centre in the display's own coordinates, so the press
        // lands on the label.
        Point start = d.LabelPosition, grip = Ui.Centre(d.LabelTimer, d);

        // Dragging by (30, 20) turns AlignCentre off in the window and in the saved file and saves
        // the rounded new position; a start of (660.4, 470) is saved as 690 and 490.
        d.MouseDown(grip, MouseButton.Left);
        d.MouseMove(grip + new Point(30, 20));
        d.MouseUp(grip + new Point(30, 20), MouseButton.Left);
        Assert.False(w.AlignCentre_aktiv);
        Assert.False(Ui.Saved.AlignCentre);
        Assert.Equal((int)Math.Round(start.X + 30), Ui.Saved.GetInteger("XPosition"));
        Assert.Equal((int)Math.Round(start.Y + 20), Ui.Saved.GetInteger("YPosition"));

        int x = Ui.Saved.GetInteger("XPosition"), y = Ui.Saved.GetInteger("YPosition");
        // Shift+Right moves 10 units and a plain Up moves 1, with Y growing downward, and each key
        // press is saved at once.
        Ui.Key(d, Key.Right, RawInputModifiers.Shift);
        Ui.Key(d, Key.Up);
        Assert.Equal(x + 10, Ui.Saved.GetInteger("XPosition"));
        Assert.Equal(y - 1, Ui.Saved.GetInteger("YPosition"));
    }

    [AvaloniaFact]
    public void Display_BackgroundImageIsReloadedWhenItsFileChangesAndClearedWhenUnset()
    {
        string png = Path.Combine(AppContext.BaseDirectory, "back.png");
        File.WriteAllBytes(png, Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8BQDwAEhQGAhKmMIQAAAABJRU5ErkJggg=="));
        // The path goes through JsonSerializer so that any backslashes in it are escaped in the
        // JSON.
        var w = Ui.Main("{\"Timer\":{\"SelectedImage\":" + System.Text.Json.JsonSerializer.Serialize(png) + "}}");
        Ui.Click(w.KijelzoButton);
        var d = Ui.Display(w)!;
        var first = d.BackgroundImage.Source;
        Assert.NotNull(first);

        // The updater task runs unawaited with a refresh interval of 50. Moving the file's write
        // time a minute ahead makes it differ from the loaded one, so a new Source must appear.
        // The updater is then stopped.
        w.Hatterfrissites_gyakorisag_adat = 50;
        _ = w.StartBackgroundImageUpdaterAsync();
        File.SetLastWriteTime(png, DateTime.Now.AddMinutes(1));
        Assert.True(Ui.Until(() => d.BackgroundImage.Source != first));
        w.StopBackgroundImageUpdater();

        // An empty SelectedImage followed by a display refresh must clear the image rather than
        // keep the last one.
        d.Settings.SelectedImage = "";
        w.FrissitKijelzoFormot();
        Assert.Null(d.BackgroundImage.Source);
    }

    [AvaloniaFact]
    public void Display_TimeFlashesWhenACountdownEndsOnlyWithFlashesOn()
    {
        var w = Ui.Main();
        Ui.Click(w.KijelzoButton);
        var d = Ui.Display(w)!;
        // With flashes off, a one-second countdown runs to its end (Start is enabled again), and
        // the time stays visible for a further second.
        w.TimerSpeed_adat = 1000;
        Ui.Click(w.ButtonSSInc);
        Ui.Click(w.ButtonStartTimer);
        Assert.True(Ui.Until(() => w.ButtonStartTimer.IsEnabled));
        Ui.Wait(1000);
        Assert.True(d.TimerVisible);

        // With flashes on, a restart counts the Timer field's second again; at its end the time
        // must vanish within 3 s and return within 2 s.
        w.TimerFlashes_aktiv = true;
        Ui.Click(w.ButtonStartTimer);
        Assert.True(Ui.Until(() => !d.TimerVisible, 3000));
        Assert.True(Ui.Until(() => d.TimerVisible, 2000));
    }

    [AvaloniaFact]
    public void MessageBar_FlashesOffThreeTimesOrContinuously()
    {
        Ui.Main();
        // Each bar is a DisplayWindow of its own with its own settings manager over the shared
        // file, so the three flash modes run side by side.
        DisplayWindow Bar(int mode)
        {
            var s = new TimerSettingsManager(Ui.SettingsFile) { MessageFlashMode = mode };
            var d = new DisplayWindow { Settings = s };
            d.Show();
            d.SetMessage("Break", true);
            return d;
        }
        var off = Bar(0);
        var three = Bar(1);
        var always = Bar(2);
        Ui.Wait(3600); // 3 flashes of 2 x 500 ms
        // Opacity is sampled every 50 ms for about 1.5 s. Mode 0 never goes dark, mode 1 has
        // finished its three flashes, and only mode 2 is still seen at 0.
        bool offDark = false, threeDark = false, alwaysDark = false;
        for (int i = 0; i < 30; i++)
        {
            Ui.Wait(50);
            offDark |= off.MessageBar.Opacity == 0;
            threeDark |= three.MessageBar.Opacity == 0;
            alwaysDark |= always.MessageBar.Opacity == 0;
        }
        Assert.False(offDark);
        Assert.False(threeDark);
        Assert.True(alwaysDark);

        always.SetMessage("Break", false);
        Assert.False(always.MessageBar.IsVisible);
        foreach (var d in new[] { off, three, always }) d.Close();
    }

    [AvaloniaFact]
    public void Language_SwitchesTheMainWindowAndTheOpenDisplay()
    {
        var w = Ui.Main();
        Ui.Click(w.KijelzoButton);
        var d = Ui.Display(w)!;
        // Loc holds the language for the whole process, so the finally block restores English even
        // when an assertion fails; the last check relies on that.
        try
        {
            Loc.SetLanguage("hu");
            Assert.Equal("Kijelző ki", w.KijelzoButton.Content);
            Assert.Equal("Kijelző: 1", w.KepernyoValasztoCombo.Items[0]);
            Assert.Equal(0, w.KepernyoValasztoCombo.SelectedIndex);
            Assert.Equal("Írd be az üzenetet...", w.TextBoxMessage.PlaceholderText);
            Assert.Equal("FENVONEX▶Timer kijelző", d.Title);
            Loc.SetLanguage("de");
            Assert.Equal("Anzeige aus", w.KijelzoButton.Content);
        }
        finally { Loc.SetLanguage("en"); }
        Assert.Equal("Display off", w.KijelzoButton.Content);
    }
}
