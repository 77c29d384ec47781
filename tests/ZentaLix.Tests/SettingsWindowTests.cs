/*
 * The settings window as the main window opens it: every change lands in i-lastdata.json, in
 * the main window and on the open display, and comes back when the window reopens; the language
 * switches every open window and is saved; the speed box and the address boxes refuse bad text
 * with one message each (found among the open windows and closed, so no test waits on it).
 * Addresses point at 127.0.0.1:9, where nothing answers.
 */
using System.Linq;
using Avalonia.Controls;
using Avalonia.Headless.XUnit;
using Avalonia.Input;
using Avalonia.Layout;
using Xunit;
using ZentaLix.Services;
using ZentaLix.Views;

namespace ZentaLix.Tests;

/// <summary>
/// Each test begins with Ui.Main, which closes the windows earlier tests left open and rewrites
/// i-lastdata.json, so no test depends on another's state.
/// </summary>
public class SettingsWindowTests
{
    internal const string Loopback = """{"vMix":{"ManualAddress":"127.0.0.1:9"},"Titler":{"Address":"127.0.0.1:9"}}""";

    /// <summary>
    /// The window is opened through the main window's button, not built directly. WaitFor returns
    /// the last visible SettingsWindow in Ui.Opened, or throws TimeoutException after five seconds.
    /// </summary>
    internal static SettingsWindow OpenSettings(MainWindow main)
    {
        Ui.Click(main.ButtonSettings);
        return Ui.WaitFor<SettingsWindow>();
    }

    internal static void Enter(Window w, TextBox box, string text)
    {
        box.Text = text;
        // The Enter key goes to the focused control, so without Focus the box would never see it
        // and nothing would be validated.
        box.Focus();
        Ui.Key(w, Key.Enter);
    }

    /// <summary>The one message that opened, its text; the message is closed.</summary>
    internal static string TakeMessage()
    {
        var dialog = Ui.WaitFor<MessageDialog>();
        // The pause gives a second dialog time to open, so Assert.Single can catch a duplicate
        // message.
        Ui.Wait(100);
        Assert.Single(Ui.Opened.OfType<MessageDialog>(), d => d.IsVisible);
        string text = Ui.Message(dialog);
        dialog.Close();
        // Lets the close be processed before the test goes on, so a later WaitFor cannot return
        // this dialog.
        Ui.Wait(50);
        return text;
    }

    [AvaloniaFact]
    public void Settings_AreSavedAppliedToTheDisplayAndShownAgainOnReopen()
    {
        var main = Ui.Main(Loopback);
        Ui.Click(main.KijelzoButton);
        var display = Ui.Display(main)!;
        var settings = OpenSettings(main);

        settings.ToggleTimerCentre.IsChecked = true;
        settings.ToggleFlashesTimer.IsChecked = true;
        settings.NumFontSize.Value = 120;
        // Ctrl with one wheel notch up adds 5, so 120 becomes the 125 checked below.
        Ui.Wheel(settings, settings.NumFontSize, 1, RawInputModifiers.Control);   // +5
        settings.NumMessageFontSize.Value = 42;
        settings.CmbMessageFlash.SelectedIndex = 2;

        var saved = Ui.Saved;
        Assert.True(saved.AlignCentre && saved.TimerFlashes);
        Assert.Equal((125, 42, 2), (saved.FontSize, saved.MessageFontSize, saved.MessageFlashMode));
        Assert.True(main.AlignCentre_aktiv && main.TimerFlashes_aktiv);
        Assert.Equal(HorizontalAlignment.Center, display.LabelTimer.HorizontalAlignment);
        // Sizes are in points and are shown in pixels at 96/72: 125 pt gives 166.667 px, compared
        // to three decimals.
        Assert.Equal(125 * 96 / 72.0, display.LabelTimer.FontSize, 3);
        Assert.Equal(42 * 96 / 72.0, display.MessageLabel.FontSize, 3);
        Assert.True(settings.NumFontSize.Maximum < 2000);   // from the display width

        // Dragging the timer on the display turns centring off; the open toggle follows.
        main.DisableAlignCentre();
        Assert.False(settings.ToggleTimerCentre.IsChecked);
        Assert.False(Ui.Saved.AlignCentre);

        // Reopening shows what was saved. Centring is not checked again, because
        // DisableAlignCentre turned it off.
        settings.Close();
        settings = OpenSettings(main);
        Assert.True(settings.ToggleFlashesTimer.IsChecked);
        Assert.Equal((125m, 42m, 2), (settings.NumFontSize.Value, settings.NumMessageFontSize.Value, settings.CmbMessageFlash.SelectedIndex));
    }

    [AvaloniaFact]
    public void Language_SwitchesEveryOpenWindowAtOnceAndIsSaved()
    {
        var main = Ui.Main(Loopback);
        var settings = OpenSettings(main);
        // Waits until the vMix status is shown, so its translated text can be compared after the
        // switch.
        Assert.True(Ui.Until(() => settings.LabelVmixStatus.IsVisible));
        try
        {
            settings.CmbLanguage.SelectedIndex = 1;   // Magyar
            Assert.Equal("hu", Ui.Saved.Language);
            Assert.Equal("Beállítások", main.ButtonSettings.Content);
            Assert.Equal("Időzítő középre igazítása", settings.LabelCentre.Text);
            Assert.Equal("A vMix nem érhető el itt: 127.0.0.1:9", settings.LabelVmixStatus.Text);

            settings.CmbLanguage.SelectedIndex = 2;   // Deutsch
            Assert.Equal("de", Ui.Saved.Language);
            Assert.Equal("Einstellungen", main.ButtonSettings.Content);
        }
        finally
        {
            // The language is shared by the whole test run, so English is restored even after a
            // failure. Later tests compare English message text.
            Loc.SetLanguage("en");
        }
    }

    [AvaloniaFact]
    public void Speed_IsKeptWithin50And200AndBadTextGivesAMessage()
    {
        var main = Ui.Main(Loopback);
        var settings = OpenSettings(main);
        var speed = settings.TextBoxTimerSpeed;

        // 250 is above the limit and is clamped to 200, shown with one decimal.
        Enter(settings, speed, "250");
        Assert.Equal(("200.0", 200.0), (speed.Text, main.TimerSpeed_adat));

        // Shift with one wheel notch down subtracts 10: 200 becomes 190.
        Ui.Wheel(settings, speed, -1, RawInputModifiers.Shift);   // -10
        Assert.Equal("190.0", speed.Text);
        Assert.Equal(190, main.TimerSpeed_adat, 3);

        // Empty text gives a message and leaves the speed at 190.
        Enter(settings, speed, "");
        Assert.Equal("Invalid number format.", TakeMessage());
        Assert.Equal(190, main.TimerSpeed_adat, 3);
    }

    [AvaloniaFact]
    public void Addresses_BadOnesGiveOneMessageAndTheSavedOneComesBack()
    {
        var main = Ui.Main(Loopback);
        var settings = OpenSettings(main);
        // LeftClick sends a pointer press and release at the header's centre, unlike Click, which
        // only raises Button.ClickEvent.
        Ui.LeftClick(settings, settings.HeaderVmix);
        Ui.LeftClick(settings, settings.HeaderTitler);

        // The cases are an octet above 255, only three octets, a port above 65535, and a space in
        // the host. Each must give one message and put the saved text back.
        foreach (string bad in new[] { "300.1.1.1", "192.168.1", "127.0.0.1:99999", "my host" })
        {
            Enter(settings, settings.TextBoxVmixIp, bad);
            Assert.StartsWith("Invalid vMix address.", TakeMessage());
            Assert.Equal("127.0.0.1:9", settings.TextBoxVmixIp.Text);
        }

        Enter(settings, settings.TextBoxVmixIp, "localhost:9");
        // Polls for up to five seconds, because the save is read back from the file and may not
        // happen at once.
        Assert.True(Ui.Until(() => Ui.Saved.VmixManualAddress == "localhost:9"));
        Assert.Equal("localhost:9", main.VMixIPandPort);

        // A scheme and a path do not save an address whose port, 70000, is above 65535.
        Enter(settings, settings.TextBoxTitlerAddress, "http://127.0.0.1:70000/json");
        Assert.StartsWith("Invalid VU Titler address.", TakeMessage());
        Assert.Equal("127.0.0.1:9", settings.TextBoxTitlerAddress.Text);
    }
}
