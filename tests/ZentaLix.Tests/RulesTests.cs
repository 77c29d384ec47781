/*
 * The rules the main window's jobs rest on: reading a time field, stepping a field or the display
 * never below 00:00:00, bad fields (message from a button, beep from the wheel, no start),
 * counting down to a time already past today, the message bar's empty and restored states, the
 * settings file's defaults, and an update server that does not answer.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Avalonia.Headless.XUnit;
using Avalonia.Input;
using Xunit;
using ZentaLix.Services;
using ZentaLix.Views;

namespace ZentaLix.Tests;

/// <summary>
/// Mixes plain facts for the parser, the settings file and the update service with Avalonia facts
/// that run through the main window.
/// </summary>
public class RulesTests
{
    [Fact]
    public void TimeFields_ReadAsATimeOfDay()
    {
        // Surrounding spaces are ignored, the result is today's date plus the time, and "7:05" is
        // read as 07:05:00.
        var (ok, time, error) = InputParser.TryParseTime(" 01:02:03 ");
        Assert.True(ok);
        Assert.Null(error);
        Assert.Equal(new TimeSpan(1, 2, 3), time - DateTime.Today);
        Assert.Equal(new TimeSpan(7, 5, 0), InputParser.TryParseTime("7:05").time - DateTime.Today);
        // Hour 24, a sign, five parts, text, an empty string and null are all refused with the
        // same message.
        foreach (var bad in new[] { "24:00:00", "-00:00:01", "1:2:3:4:5", "abc", "", null })
        {
            var r = InputParser.TryParseTime(bad);
            Assert.False(r.ok, bad);
            Assert.Equal("The specified time format is invalid. Use: 00:00:00", r.error);
        }
    }

    [AvaloniaFact]
    public void Adjusting_NeverGoesBelowZero()
    {
        var w = Ui.Main();
        // 00:00:01 minus one minute stays at 00:00:00 rather than going negative, and so does the
        // countdown field and a wheel step down.
        Ui.Click(w.ButtonSSInc);
        Ui.Click(w.ButtonMMDec);
        Ui.Click(w.ButtonHHDec2);
        Ui.Wheel(w, w.BorderTimer, -1);
        Assert.Equal("00:00:00", w.TextBoxTimer.Text);
        Assert.Equal("00:00:00", w.TextBoxCountdownTo.Text);

        w.RadioButtonStopper.IsChecked = true;
        w.TimerSpeed_adat = 1000;
        Ui.Click(w.ButtonStartTimer);
        Assert.True(Ui.Until(() => w.TextboxDisplayTimer.Text == "00:00:02"));
        Ui.Click(w.ButtonPauseTimer);
        // Shift takes an hour off the paused display at 00:00:02, which is clamped to 00:00:00.
        Ui.Wheel(w, w.BorderDisplayTimer, -1, RawInputModifiers.Shift);
        Assert.Equal("00:00:00", w.TextboxDisplayTimer.Text);
    }

    [AvaloniaFact]
    public void BadField_ButtonGivesAMessageWheelOnlyBeepsStartDoesNotRun()
    {
        var w = Ui.Main();
        w.TextBoxTimer.Text = "later";
        // A wheel step over a bad field opens no dialog within 200 ms and leaves the text as it
        // was.
        Ui.Wheel(w, w.BorderTimer, 1);
        Ui.Wait(200);
        Assert.Empty(Ui.Opened.OfType<MessageDialog>());
        Assert.Equal("later", w.TextBoxTimer.Text);

        Ui.Click(w.ButtonHHInc);
        var message = Ui.WaitFor<MessageDialog>();
        Assert.Equal("Incorrect time format in Timer.", Ui.Message(message));
        message.Close();

        // A bad field also blocks the start, and the buttons stay in their stopped state.
        Ui.Click(w.ButtonStartTimer);
        Assert.Equal("Invalid time.", Ui.Message(Ui.WaitFor<MessageDialog>()));
        Assert.True(w.ButtonStartTimer.IsEnabled);
        Assert.False(w.ButtonPauseTimer.IsEnabled);
        Assert.False(w.ButtonStopTimer.IsEnabled);
    }

    [AvaloniaFact]
    public void CountdownTo_ATimeAlreadyPastCountsToTomorrow()
    {
        var w = Ui.Main();
        w.RadioButtonCountdownTo.IsChecked = true;
        // A time an hour ago is reached tomorrow, so the display shows 24 − 1 = 23 hours, from
        // 22:59:55 to 23:00:00.
        w.TextBoxCountdownTo.Text = DateTime.Now.AddHours(-1).ToString("HH:mm:ss");
        Ui.Click(w.ButtonStartTimer);
        Assert.True(Ui.Until(() => w.TextboxDisplayTimer.Text != "00:00:00"));
        Assert.InRange(Ui.Time(w.TextboxDisplayTimer.Text), TimeSpan.Parse("22:59:55"), TimeSpan.Parse("23:00:00"));
    }

    [AvaloniaFact]
    public void Message_EmptyTextHidesAndABlankSavedMessageIsNotShownAtStart()
    {
        var w = Ui.Main("""{"Message":{"Text":"Doors open","Visible":true}}""");
        Assert.True(w.ButtonMessageHide.IsEnabled);
        // Showing blank text hides the message and saves it as hidden, but the saved text keeps
        // "Doors open".
        w.TextBoxMessage.Text = "   ";
        Ui.Click(w.ButtonMessageShow);
        Assert.False(w.ButtonMessageHide.IsEnabled);
        Assert.False(Ui.Saved.MessageVisible);
        Assert.Equal("Doors open", Ui.Saved.MessageText);

        // A saved blank text is not shown at start even when saved as visible.
        w = Ui.Main("""{"Message":{"Text":"  ","Visible":true}}""");
        Assert.False(w.ButtonMessageHide.IsEnabled);
        Assert.Equal("Show", w.ButtonMessageShow.Content);
    }

    [Fact]
    public void Settings_DefaultsForANewFileMissingKeysAndABrokenFile()
    {
        string file = Path.Combine(AppContext.BaseDirectory, "defaults-test.json");
        // The file is deleted first so that the defaults come from a newly created file.
        File.Delete(file);
        TimerSettingsManager.CheckAndCreateDefaultJson(file);
        var s = new TimerSettingsManager(file);
        Assert.Equal(("Arial", 100, 660, 470, 1), (s.FontFamily, s.FontSize, s.GetInteger("XPosition"), s.GetInteger("YPosition"), s.NumberOfRuns));
        // The default message background is compared as the raw ARGB value 0xB4000000.
        Assert.Equal((60, 0xB4000000u, 0, "en", false), (s.MessageFontSize, s.MessageBackColor.ToUInt32(), s.MessageFlashMode, s.Language, s.AlignCentre));
        Assert.Null(s.LastError);

        s.FontSize = 55;
        s.Save();
        TimerSettingsManager.CheckAndCreateDefaultJson(file); // an existing file stays
        Assert.Equal(55, new TimerSettingsManager(file).FontSize);

        // A file that is not valid JSON sets LastError and falls back to the defaults, with a font
        // size of 100.
        File.WriteAllText(file, "{ not json");
        s = new TimerSettingsManager(file);
        Assert.StartsWith("Error loading settings", s.LastError);
        Assert.Equal(100, s.FontSize);
    }

    [Fact]
    public async Task UpdateCheck_AServerThatDoesNotAnswerGivesNoVersionAtOnce()
    {
        var watch = Stopwatch.StartNew();
        Assert.Null(await UpdateService.GetLatestVersionAsync()); // 127.0.0.1:9, set for the tests
        // No answer must mean no version, and within 3 s.
        Assert.True(watch.Elapsed < TimeSpan.FromSeconds(3));
    }
}
