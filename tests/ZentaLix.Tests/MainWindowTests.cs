/*
 * One test per job of the main window, driven through its own buttons, keys and wheel as the
 * program wires them. TimerSpeed_adat 1000 % makes a counted second last 100 ms, so the timers run
 * quickly.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using Avalonia.Controls;
using Avalonia.Headless;
using Avalonia.Headless.XUnit;
using Avalonia.Input;
using Avalonia.Media;
using Xunit;
using ZentaLix.Services;
using ZentaLix.Views;

namespace ZentaLix.Tests;

/// <summary>
/// Each test starts a fresh main window through Ui.Main and checks results through the controls and
/// through Ui.Saved, which reads back the settings file.
/// </summary>
public class MainWindowTests
{
    [AvaloniaFact]
    public void Start_CreatesTheSettingsFileCountsRunsShowsTheDonationAndASavedError()
    {
        // With no settings given, the file is created with the default font size 100, and the run
        // count is expected to reach 2.
        Ui.Main(json: null);
        Assert.True(File.Exists(Ui.SettingsFile));
        Assert.True(Ui.Until(() => Ui.Saved.NumberOfRuns == 2));
        Assert.Equal(100, Ui.Saved.FontSize);

        // A saved count of 31 with German selected shows the donation form in German, and the
        // count is then saved as 32.
        var w = Ui.Main("""{"General":{"NumberOfRuns":31,"Language":"de"}}""");
        Assert.Equal("Anzeige", w.KijelzoButton.Content);
        var donation = Ui.WaitFor<UpdateForm>();
        Assert.Equal("Spende", donation.Title);
        donation.Close();
        Assert.True(Ui.Until(() => Ui.Saved.NumberOfRuns == 32));

        // Unreadable JSON still opens the window, and the load error appears as a dialog.
        Ui.Main("{ broken");
        var error = Ui.WaitFor<MessageDialog>();
        Assert.StartsWith("Error loading settings", Ui.Message(error));
        error.Close();
    }

    [AvaloniaFact]
    public void Clock_ShowsTheTimeOfDayEverySecond()
    {
        var w = Ui.Main();
        // The wait of over a second lets the clock update at least once; the shown time may be 1 s
        // ahead or 2 s behind the test's own clock.
        Ui.Wait(1100);
        var shown = Ui.Time(w.TextBoxExactTime.Text);
        Assert.InRange((DateTime.Now.TimeOfDay - shown).TotalSeconds, -1, 2);
    }

    [AvaloniaFact]
    public void TimerMode_StartsPausesResumesAndStopsFromTheTimerField()
    {
        var w = Ui.Main();
        w.TimerSpeed_adat = 1000;
        // Five clicks on the seconds step give 00:00:05.
        for (int i = 0; i < 5; i++) Ui.Click(w.ButtonSSInc);
        Assert.Equal("00:00:05", w.TextBoxTimer.Text);

        Ui.Click(w.ButtonStartTimer);
        // Pausing at 00:00:03 must hold the display: 300 ms is three counted seconds at this
        // speed, and none may pass.
        Assert.True(Ui.Until(() => w.TextboxDisplayTimer.Text == "00:00:03"));
        Ui.Click(w.ButtonPauseTimer);
        string held = w.TextboxDisplayTimer.Text!;
        Ui.Wait(300);
        Assert.Equal(held, w.TextboxDisplayTimer.Text);

        Ui.Key(w, Key.Space); // resumes from the held time
        Assert.True(Ui.Until(() => w.TextboxDisplayTimer.Text != held));
        w.MouseDown(new Avalonia.Point(3, 3), MouseButton.Right); // right click on the window: pause
        w.MouseUp(new Avalonia.Point(3, 3), MouseButton.Right);
        held = w.TextboxDisplayTimer.Text!;
        Ui.Wait(300);
        Assert.Equal(held, w.TextboxDisplayTimer.Text);
        Assert.True(w.ButtonStartTimer.IsEnabled);

        // Stop puts the display back to the Timer field's value.
        Ui.Click(w.ButtonStopTimer);
        Assert.Equal("00:00:05", w.TextboxDisplayTimer.Text);
        Ui.Click(w.ButtonStartTimer); // runs to the end
        Assert.True(Ui.Until(() => w.ButtonStartTimer.IsEnabled));
        Assert.Equal("00:00:00", w.TextboxDisplayTimer.Text);
        Ui.Click(w.ButtonStartTimer); // a fresh start counts from the Timer field, not the display
        Assert.True(Ui.Until(() => w.TextboxDisplayTimer.Text == "00:00:04"));
    }

    [AvaloniaFact]
    public void Stopwatch_CountsUpAndStopResetsIt()
    {
        var w = Ui.Main();
        w.TimerSpeed_adat = 1000;
        // The stopwatch counts up from zero rather than from the Timer field.
        w.RadioButtonStopper.IsChecked = true;
        Ui.Click(w.ButtonStartTimer);
        Assert.True(Ui.Until(() => w.TextboxDisplayTimer.Text == "00:00:03"));
        Ui.Click(w.ButtonStopTimer);
        Assert.Equal("00:00:00", w.TextboxDisplayTimer.Text);
    }

    [AvaloniaFact]
    public void CountdownTo_CountsDownToTheTimeOfDay()
    {
        var w = Ui.Main();
        w.RadioButtonCountdownTo.IsChecked = true;
        // The target is an hour ahead, so the first shown value lies between 00:59:55 and
        // 01:00:00, allowing for seconds lost before the check.
        w.TextBoxCountdownTo.Text = DateTime.Now.AddHours(1).ToString("HH:mm:ss");
        Ui.Click(w.ButtonStartTimer);
        Assert.True(Ui.Until(() => w.TextboxDisplayTimer.Text != "00:00:00"));
        Assert.InRange(Ui.Time(w.TextboxDisplayTimer.Text), TimeSpan.Parse("00:59:55"), TimeSpan.Parse("01:00:00"));
    }

    [AvaloniaFact]
    public void ExactTime_TheDisplayFollowsTheClockOnceStarted()
    {
        var w = Ui.Main();
        w.RadioButtonTime.IsChecked = true;
        Ui.Click(w.ButtonStartTimer);
        Ui.Wait(1100);
        // Once started, the display copies the clock field, and Start stays disabled.
        Assert.Equal(w.TextBoxExactTime.Text, w.TextboxDisplayTimer.Text);
        Assert.False(w.ButtonStartTimer.IsEnabled);
    }

    [AvaloniaFact]
    public void Adjusting_ButtonsAndWheelStepHoursMinutesSeconds()
    {
        var w = Ui.Main();
        // H+1, M+1, S+1, S+1, S−1 gives 01:01:01.
        Ui.Click(w.ButtonHHInc); Ui.Click(w.ButtonMMInc); Ui.Click(w.ButtonSSInc);
        Ui.Click(w.ButtonSSInc); Ui.Click(w.ButtonSSDec);
        Assert.Equal("01:01:01", w.TextBoxTimer.Text);
        // The wheel steps minutes with Control, hours with Shift and seconds with no key: 01:01:01
        // becomes 01:02:01, then 00:02:01, then 00:02:00.
        Ui.Wheel(w, w.BorderTimer, 1, RawInputModifiers.Control);
        Ui.Wheel(w, w.BorderTimer, -1, RawInputModifiers.Shift);
        Ui.Wheel(w, w.BorderTimer, -1);
        Assert.Equal("00:02:00", w.TextBoxTimer.Text);

        // A step borrows across units: 00:00:00 plus one hour is 01:00:00, minus one minute is
        // 00:59:00, and one wheel second gives 00:59:01.
        Ui.Click(w.ButtonHHInc2); Ui.Click(w.ButtonMMDec2);
        Ui.Wheel(w, w.BorderCountdownTo, 1);
        Assert.Equal("00:59:01", w.TextBoxCountdownTo.Text);

        w.TimerSpeed_adat = 1; // start, then turn the running display with the wheel
        Ui.Click(w.ButtonStartTimer);
        // The wheel also turns the running display: Control adds one minute to 00:02:00.
        Ui.Wheel(w, w.BorderDisplayTimer, 1, RawInputModifiers.Control);
        Assert.Equal("00:03:00", w.TextboxDisplayTimer.Text);
    }

    [AvaloniaFact]
    public void SpreadsheetRows_FillTitleAndFieldsAndStep()
    {
        var w = Ui.Main();
        // The private file path is set directly to a sheet with a header row and two rows, so no
        // file picker is needed.
        Ui.SetField(w, "_fullFilePath", Ui.Xlsx("rows.xlsx",
            ["Title", "Timer"], ["Opening", "00:10:00"], ["Keynote", "#0.5"]));
        Ui.LeftClick(w, w.BorderExcelTitle, RawInputModifiers.Shift); // Shift+click: (re)load
        // Loading shows the first row's title and puts its time into both time fields.
        Assert.True(Ui.Until(() => w.LabelExcelTitle.Text == "Opening"));
        Assert.Equal("00:10:00", w.TextBoxTimer.Text);
        Assert.Equal("00:10:00", w.TextBoxCountdownTo.Text);

        Ui.Click(w.XlsxNext);
        Assert.Equal("Keynote", w.LabelExcelTitle.Text);
        // The cell "#0.5" is expected as 12:00:00, that is 0.5 of 24 hours.
        Assert.Equal("12:00:00", w.TextBoxTimer.Text);
        Ui.Click(w.XlsxNext); // the last row stays
        // Wheel up over the title steps back, here from the last row to the first.
        Ui.Wheel(w, w.BorderExcelTitle, 1);
        Assert.Equal("Opening", w.LabelExcelTitle.Text);

        // Overwriting the sheet with plain text makes the next reload fail with an error dialog.
        File.WriteAllText(Path.Combine(AppContext.BaseDirectory, "rows.xlsx"), "not a spreadsheet");
        Ui.LeftClick(w, w.BorderExcelTitle, RawInputModifiers.Shift);
        Assert.Contains("An error occurred while loading the Excel file", Ui.Message(Ui.WaitFor<MessageDialog>()));
    }

    [AvaloniaFact]
    public void Identify_ShowsANumberOnEveryScreenForTwoSeconds()
    {
        var w = Ui.Main();
        Ui.Click(w.KepernyoEllenorzes);
        // The overlay is the only opened object of the plain Window type, and with one screen it
        // shows the number 1; it is still visible at 1.5 s and gone by 3 s.
        var overlay = Ui.Opened.Single(o => o.GetType() == typeof(Window));
        var number = (TextBlock)((Border)overlay.Content!).Child!;
        Assert.Equal("1", number.Text);
        Ui.Wait(1500);
        Assert.True(overlay.IsVisible);
        Assert.True(Ui.Until(() => !overlay.IsVisible, 1500));
    }

    [AvaloniaFact]
    public void MessageBar_EnterShowsEscHidesAndTheMessageIsRestoredAtStart()
    {
        var w = Ui.Main("""{"Message":{"FontSize":30,"ColorArgb":-256,"BackColorArgb":-16777216}}""");
        Ui.Click(w.KijelzoButton);
        var d = Ui.Display(w)!;
        w.TextBoxMessage.Text = "Coffee break";
        // Enter acts on the message only while the message box has focus.
        w.TextBoxMessage.Focus();
        Ui.Key(w, Key.Enter);
        Assert.True(d.MessageBar.IsVisible);
        Assert.Equal("Coffee break", d.MessageLabel.Text);
        // 30 pt shows as 40, that is 30 × 4/3; ARGB -256 is expected as yellow and -16777216 as
        // black.
        Assert.Equal(40, d.MessageLabel.FontSize); // 30 pt
        Assert.Equal(Colors.Yellow, ((ISolidColorBrush)d.MessageLabel.Foreground!).Color);
        Assert.Equal(Colors.Black, ((ISolidColorBrush)d.MessageBar.Background!).Color);
        Assert.Equal("Update", w.ButtonMessageShow.Content);
        Assert.True(Ui.Saved.MessageVisible);

        Ui.Key(w, Key.Escape);
        Assert.False(d.MessageBar.IsVisible);
        Assert.False(Ui.Saved.MessageVisible);
        // Enter shows the message again, so the restart below finds it saved as visible.
        Ui.Key(w, Key.Enter);

        // keep: true starts a new window over the same settings file, so the text and its visible
        // state must come back from the file.
        w = Ui.Main(keep: true);
        Assert.Equal("Coffee break", w.TextBoxMessage.Text);
        Assert.True(w.ButtonMessageHide.IsEnabled);
        Ui.Click(w.KijelzoButton);
        Assert.True(Ui.Display(w)!.MessageBar.IsVisible);
    }

    [AvaloniaFact]
    public void Help_OpensTheManualAlsoForALanguageWithoutItsOwn()
    {
        var w = Ui.Main("""{"General":{"Language":"hu"}}""");
        Ui.Click(w.ButtonHelp);
        // With Hungarian selected, the English manual opens, judged by its title and first line.
        var manual = Ui.WaitFor<Window>(m => m.Title == "VU Timer - User Manual");
        var text = (SelectableTextBlock)((ScrollViewer)manual.Content!).Content!;
        Assert.StartsWith("# ZentaLix - User Manual", text.Text);
    }

    [AvaloniaFact]
    public async Task UpdateCheck_ANewerVersionOnTheServerShowsTheDownloadLink()
    {
        using var server = new HttpListener();
        // The port is derived from the process id so that parallel test processes differ: pid
        // 12345 gives 18345, always within 18000–18999.
        int port = 18000 + Environment.ProcessId % 1000;
        server.Prefixes.Add($"http://127.0.0.1:{port}/");
        server.Start();
        // The listener answers only one request, the startup update check, with a version higher
        // than the program's.
        _ = Task.Run(async () =>
        {
            var ctx = await server.GetContextAsync();
            var body = Encoding.UTF8.GetBytes("""{"verzio":"99.1"}""");
            await ctx.Response.OutputStream.WriteAsync(body);
            ctx.Response.Close();
        });
        // LatestVersionUrl is static, so the old value is put back in finally even if an assertion
        // fails.
        string old = UpdateService.LatestVersionUrl;
        UpdateService.LatestVersionUrl = $"http://127.0.0.1:{port}/";
        try
        {
            Ui.Main();
            var update = Ui.WaitFor<UpdateForm>();
            Assert.Equal("Update available", update.Title);
            Assert.Contains("Latest version: 99.1", update.FindControl<TextBlock>("LblMessage")!.Text);
            Assert.Equal("https://downloads.example/zentalix/", update.FindControl<TextBlock>("LinkLabel")!.Text);
        }
        finally { UpdateService.LatestVersionUrl = old; }
        await Task.CompletedTask;
    }

    [AvaloniaFact]
    public void Closing_StopsTimersClosesTheDisplayAndSavesVmixOff()
    {
        var w = Ui.Main("""{"vMix":{"vMixEnableToggle":true}}""");
        Ui.Click(w.KijelzoButton);
        var d = Ui.Display(w)!;
        Ui.Click(w.ButtonHelp);
        var manual = Ui.WaitFor<Window>(m => m.Title == "VU Timer - User Manual");
        // The vMix check timer is started by hand so that the close can be seen to stop it.
        w.VMixCheckTimer.Start();
        w.Close();
        // Closing the main window also closes the display and the manual, and saves the vMix
        // toggle as off.
        Assert.False(d.IsVisible);
        Assert.False(manual.IsVisible);
        Assert.False(w.VMixCheckTimer.IsEnabled);
        Assert.False(Ui.Saved.VMixEnableToggle);
    }
}
