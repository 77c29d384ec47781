''' <summary>One test per job of GoStreamTimer, through the forms as the program joins them.</summary>
Public Class JobTests
    Inherits UiTest

    <Fact>
    Sub StartShowsTitleBarWritesSettingsAndCountsTheRun()
        ' StartMain without JSON begins from a deleted i-lastdata.json, so every value read back
        ' below was written by this one start.
        Dim main = StartMain()
        Assert.Equal(FormBorderStyle.None, main.FormBorderStyle)
        ' CustomTitleBar and TitleLabel are the names CreateCustomTitleBar gives its panel and
        ' label, so the form's control tree finds the title by name.
        Assert.Equal("FENVONEX▶Timer", main.Controls("CustomTitleBar").Controls("TitleLabel").Text)
        Assert.Equal("Arial", Saved()("Timer")("FontFamily").GetValue(Of String))
        ' A new settings file holds NumberOfRuns 1, as the defaults test shows, and one start
        ' saves it raised to 2.
        Assert.Equal(2, Saved()("General")("NumberOfRuns").GetValue(Of Integer))
        ' ZentaLix.xlsx loaded beside the exe without an error; no reminder on the first run.
        Assert.Empty(Dialogs)
    End Sub

    <Fact>
    Sub ClockShowsTheCurrentTime()
        Dim main = StartMain()
        ' Clearing the box first makes the wait end only once the clock has written it again.
        main.TextBoxExactTime.Text = ""
        Assert.True(Pump(1500, Function() main.TextBoxExactTime.Text <> ""))
        ' The shown time lags the real clock by up to one tick plus the pump's sleep, hence the
        ' window of -1 to 2 seconds.
        Dim off = DateTime.Now.TimeOfDay - TimeSpan.Parse(main.TextBoxExactTime.Text)
        Assert.InRange(off.TotalSeconds, -1, 2)
    End Sub

    <Fact>
    Sub TimerCountsDownPausesResumesAndStops()
        Dim main = StartMain()
        ' The speed test pairs a speed of 200 with a 500 ms countdown interval, so the drop of two
        ' seconds to 00:00:58 fits in the 2500 ms wait.
        main.TimerSpeed_adat = "200"
        main.TextBoxTimer.Text = "00:01:00"
        main.ButtonStartTimer.PerformClick()
        Assert.True(Pump(2500, Function() main.TextboxDisplayTimer.Text = "00:00:58"))
        main.ButtonPauseTimer.PerformClick()
        Pump(1100)
        Assert.Equal("00:00:58", main.TextboxDisplayTimer.Text)
        Raise(main, "OnKeyDown", New KeyEventArgs(Keys.Space))
        Assert.True(Pump(1500, Function() main.TextboxDisplayTimer.Text = "00:00:57"))
        ' A right press on the display box pauses again, so the next 1100 ms, two ticks at this
        ' speed, leave 00:00:57.
        Mouse(main.TextboxDisplayTimer, "OnMouseDown", MouseButtons.Right, 5, 5)
        Pump(1100)
        Assert.Equal("00:00:57", main.TextboxDisplayTimer.Text)
        main.ButtonStopTimer.PerformClick()
        Assert.Equal("00:01:00", main.TextboxDisplayTimer.Text)
    End Sub

    <Fact>
    Sub StopwatchCountsUpAndStopResetsIt()
        Dim main = StartMain()
        main.RadioButtonStopper.Checked = True
        main.ButtonStartTimer.PerformClick()
        main.ButtonSSInc.PerformClick() ' the Timer field's ▲ and wheel leave the stopwatch running
        Wheel(main.TextBoxTimer, 120)
        ' The stopwatch reaches 00:00:02 by its own ticks within 3500 ms, since the ▲ and the
        ' wheel above left it alone.
        Assert.True(Pump(3500, Function() main.TextboxDisplayTimer.Text = "00:00:02"))
        main.ButtonStopTimer.PerformClick()
        ' Unlike the countdown, whose stop restores the Timer field's value, the stopwatch's stop
        ' goes back to 00:00:00.
        Assert.Equal("00:00:00", main.TextboxDisplayTimer.Text)
    End Sub

    <Fact>
    Sub CountdownToCountsDownToTheTimeOfDay()
        Dim main = StartMain()
        main.RadioButtonCountdownTo.Checked = True
        ' The target is 30 minutes ahead, less the fraction of a second the format drops, so the
        ' first remaining time shown lies between 00:29:50 and 00:29:59.
        main.TextBoxCountdownTo.Text = DateTime.Now.AddMinutes(30).ToString("HH:mm:ss")
        main.ButtonStartTimer.PerformClick()
        Assert.True(Pump(1500, Function() main.TextboxDisplayTimer.Text.StartsWith("00:29:5")))
    End Sub

    <Fact>
    Sub ExactTimeFollowsTheClockOnceStarted()
        Dim main = StartMain()
        main.RadioButtonTime.Checked = True
        Pump(1200)
        ' Before Start the exact-time mode leaves the display at zero even after a full clock
        ' tick.
        Assert.Equal("00:00:00", main.TextboxDisplayTimer.Text)
        main.ButtonStartTimer.PerformClick()
        Assert.True(Pump(1500, Function() main.TextboxDisplayTimer.Text <> "00:00:00"))
        Assert.Equal(main.TextBoxExactTime.Text, main.TextboxDisplayTimer.Text)
    End Sub

    <Fact>
    Sub ButtonsAndWheelAdjustBothFieldsAndTheRunningDisplay()
        Dim main = StartMain()
        main.ButtonHHInc.PerformClick()
        main.ButtonMMInc.PerformClick()
        main.ButtonSSInc.PerformClick()
        main.ButtonMMDec.PerformClick()
        Wheel(main.TextBoxTimer, 120)
        ' Trace from 00:00:00: hours ▲ gives 01:00:00, minutes ▲ 01:01:00, seconds ▲ 01:01:01,
        ' minutes ▼ 01:00:01, and one wheel notch up adds a second for 01:00:02.
        Assert.Equal("01:00:02", main.TextBoxTimer.Text)
        main.TextBoxCountdownTo.Text = "12:00:00"
        main.ButtonHHDec2.PerformClick()
        main.ButtonSSInc2.PerformClick()
        Wheel(main.TextBoxCountdownTo, -120)
        ' From 12:00:00 the hours ▼ gives 11:00:00, the seconds ▲ 11:00:01, and one notch down
        ' takes that second back.
        Assert.Equal("11:00:00", main.TextBoxCountdownTo.Text)

        main.ButtonStartTimer.PerformClick()
        Wheel(main.TextboxDisplayTimer, 120)
        ' The countdown starts from the field's 01:00:02, and a notch up on the running display
        ' adds a second before any tick.
        Assert.Equal("01:00:03", main.TextboxDisplayTimer.Text)
        main.ButtonSSInc2.PerformClick() ' the Countdown-to field's ▲ and wheel leave the timer running
        Wheel(main.TextBoxCountdownTo, 120)
        ' One tick then brings 01:00:03 down to 01:00:02, showing the two inputs above did not
        ' touch it.
        Assert.True(Pump(1500, Function() main.TextboxDisplayTimer.Text = "01:00:02"))
        Assert.Empty(Dialogs)
    End Sub

    <Fact>
    Sub ClickLoadsASpreadsheetWhoseRowsFillTheFieldsAndStep()
        Dim rows = Path.Combine(Dir, "rows.xlsx")
        WriteXlsx(rows, {"Opening", "00:05:00"}, {"Keynote", "00:20:00"})
        Dim main = StartMain()
        OnDialog = PickFile(rows)
        Raise(main.LabelExcelTitle, "OnClick", EventArgs.Empty)
        ' Loading shows the first row and writes its time into both the Timer and the Countdown-to
        ' fields.
        Assert.Equal({"Opening", "00:05:00", "00:05:00"}, {main.LabelExcelTitle.Text, main.TextBoxTimer.Text, main.TextBoxCountdownTo.Text})
        main.xlsx_next.PerformClick()
        Assert.Equal({"Keynote", "00:20:00"}, {main.LabelExcelTitle.Text, main.TextBoxTimer.Text})
        ' A notch up on the title label steps back one row, from Keynote to Opening.
        Wheel(main.LabelExcelTitle, 120)
        Assert.Equal("Opening", main.LabelExcelTitle.Text)

        Using wb As New ClosedXML.Excel.XLWorkbook() ' a header row without a Timer column leaves the fields as they are
            wb.AddWorksheet("Sheet1").Cell(1, 1).Value = "Title"
            wb.Worksheet(1).Cell(2, 1).Value = "Break"
            wb.SaveAs(rows)
        End Using
        ' OnDialog still picks rows.xlsx, so this click reloads the rewritten file at the same
        ' path.
        Raise(main.LabelExcelTitle, "OnClick", EventArgs.Empty)
        ' The title comes from the new row, while the Timer field keeps 00:05:00 from the Opening
        ' row.
        Assert.Equal({"Break", "00:05:00"}, {main.LabelExcelTitle.Text, main.TextBoxTimer.Text})
    End Sub

    <Fact>
    Sub DisplayOpensOnTheChosenScreenShowsTheRunningTimeAndCloses()
        ' The two negative colour values are signed ARGB ints, compared below with Color.Red and
        ' Color.Blue.
        Dim main = StartMain("{""Timer"":{""FontFamily"":""Arial"",""FontSize"":80,""ColorArgb"":-65536,""PictureBoxBackColor"":-16776961}}")
        main.Kijelzo_button.PerformClick()
        Dim display = Application.OpenForms.OfType(Of GoStreamTimer_Display)().Single()
        Assert.Equal("Display off", main.Kijelzo_button.Text)
        Assert.Equal(Screen.AllScreens(main.kepernyo_valaszto_combo.SelectedIndex).Bounds, display.Bounds)
        Assert.Equal({80.0F, Color.Red.ToArgb(), Color.Blue.ToArgb()}, {display.LabelTimer.Font.Size, display.LabelTimer.ForeColor.ToArgb(), display.PictureBox1.BackColor.ToArgb()})
        ' 660 is the XPosition default the settings test reads; the arrow-key test moves the label
        ' on from this point.
        Assert.Equal(New Point(660, 470), display.LabelTimer.Location)

        main.TimerSpeed_adat = "200"
        main.TextBoxTimer.Text = "00:10:00"
        main.ButtonStartTimer.PerformClick()
        Assert.True(Pump(1500, Function() display.LabelTimer.Text = "00:09:59"))
        main.Kijelzo_button.PerformClick()
        Assert.True(display.IsDisposed)
        Assert.Equal("Display on", main.Kijelzo_button.Text)
    End Sub

    <Fact>
    Sub IdentifyShowsANumberOnEveryScreenForTwoSeconds()
        Dim main = StartMain()
        main.kepernyo_ellenorzes.PerformClick()
        Dim overlays = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Controls.Count = 1 AndAlso f.Controls(0).Text = "1").ToList()
        Assert.Equal(Screen.AllScreens.Length, overlays.Count)
        ' After 1500 ms the overlays are still up, and within the next 1500 ms they are gone,
        ' which brackets the two seconds.
        Pump(1500)
        Assert.False(overlays(0).IsDisposed)
        Assert.True(Pump(1500, Function() overlays(0).IsDisposed))
    End Sub

    <Fact>
    Sub SettingsChangesAreSavedAndAppliedToTheDisplay()
        ' An unknown font family must not stop the display from opening; an exception on the UI
        ' thread would fail the test when UiTest is disposed.
        Dim main = StartMain("{""Timer"":{""FontFamily"":""No Such Font""}}")
        main.Kijelzo_button.PerformClick()
        Dim display = Application.OpenForms.OfType(Of GoStreamTimer_Display)().Single()
        Dim settings = OpenSettings(main)
        Assert.Equal("FENVONEX▶Timer / Settings", settings.Controls("CustomTitleBar").Controls("TitleLabel").Text)

        settings.numFontSize.Value = 120
        Raise(settings.Label_centre, "OnClick", EventArgs.Empty)
        Raise(settings.Label_flashes, "OnClick", EventArgs.Empty)
        Assert.Equal(120, Saved()("Timer")("FontSize").GetValue(Of Integer))
        Assert.True(Saved()("Timer")("AlignCentre").GetValue(Of Boolean))
        Assert.True(Saved()("Timer")("TimerFlashes").GetValue(Of Boolean))
        Assert.Equal(120.0F, display.LabelTimer.Font.Size)
        ' With centring on, the label's Left is half the room left over, by integer division.
        Assert.Equal((display.Width - display.LabelTimer.Width) \ 2, display.LabelTimer.Left)

        Wheel(settings.TextBoxTimerSpeed, 120)
        ' The speed starts at 100, and one notch up adds 0.1.
        Assert.Equal("100.1", main.TimerSpeed_adat)
        settings.TextBoxTimerSpeed.Text = "fast"
        Raise(settings.TextBoxTimerSpeed, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal({"MessageBoxForm: Error"}, Dialogs)
    End Sub

    <Fact>
    Sub ClosingStopsTheTimersClosesTheOtherWindowsAndSavesVmixOff()
        ' The toggle starts on so that closing can be seen saving it as off.
        Dim main = StartMain("{""vMix"":{""vMixEnableToggle"":true}}")
        main.Kijelzo_button.PerformClick()
        Dim display = Application.OpenForms.OfType(Of GoStreamTimer_Display)().Single()
        Dim settings = OpenSettings(main)
        main.ButtonStartTimer.PerformClick()
        CType(main.Controls("CustomTitleBar").Controls("CloseButton"), Button).PerformClick()
        Assert.True(main.IsDisposed AndAlso display.IsDisposed AndAlso settings.IsDisposed)
        Assert.False(CType(Field(main, "countdownTimer"), Timer).Enabled)
        Assert.False(Saved()("vMix")("vMixEnableToggle").GetValue(Of Boolean))
    End Sub
End Class
