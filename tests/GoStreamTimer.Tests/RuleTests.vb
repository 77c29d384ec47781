Imports System.Drawing.Imaging

''' <summary>The rules, branches and error paths that GoStreamTimer's jobs rest on.</summary>
Public Class RuleTests
    Inherits UiTest

    <Fact>
    Sub FieldsNeverGoBelowZeroAndABadFieldGivesAMessageOrABeep()
        Dim main = StartMain()
        main.TextBoxTimer.Text = "00:00:30"
        ' 00:00:30 less a minute would go below zero, so the field stops at 00:00:00, and the
        ' notch down below leaves it there.
        main.ButtonMMDec.PerformClick()
        Wheel(main.TextBoxTimer, -120)
        main.TextBoxCountdownTo.Text = "00:30:00"
        ' Likewise 00:30:00 less an hour stops at zero.
        main.ButtonHHDec2.PerformClick()
        Assert.Equal({"00:00:00", "00:00:00"}, {main.TextBoxTimer.Text, main.TextBoxCountdownTo.Text})
        Assert.Empty(Dialogs)

        main.TextBoxTimer.Text = "soon"
        main.TextBoxCountdownTo.Text = "later"
        ' A wheel notch on text that does not parse changes nothing and opens no dialog.
        Wheel(main.TextBoxCountdownTo, 120)
        Assert.Empty(Dialogs)
        main.ButtonSSInc.PerformClick()
        Assert.Equal({"soon", "later"}, {main.TextBoxTimer.Text, main.TextBoxCountdownTo.Text})
        ' The ▲ button on the unparsable field opens one message box and leaves both texts as they
        ' were.
        Assert.Single(Dialogs)
        main.ButtonStartTimer.PerformClick()
        Assert.Equal("MessageBoxForm: Incorrect format", Dialogs.Last())
    End Sub

    <Fact>
    Sub WheelOnTheDisplayAdjustsTheStopwatchButNotTheExactTime()
        Dim main = StartMain()
        main.RadioButtonStopper.Checked = True
        main.ButtonStartTimer.PerformClick()
        ' Paused at 00:00:01, a notch up on the display adds a second to the stopwatch.
        Assert.True(Pump(2500, Function() main.TextboxDisplayTimer.Text = "00:00:01"))
        main.ButtonPauseTimer.PerformClick()
        Wheel(main.TextboxDisplayTimer, 120)
        Assert.Equal("00:00:02", main.TextboxDisplayTimer.Text)
        main.RadioButtonTime.Checked = True
        ' In exact-time mode the wheel on the display changes nothing.
        Wheel(main.TextboxDisplayTimer, 120)
        Assert.Equal("00:00:02", main.TextboxDisplayTimer.Text)
    End Sub

    <Fact>
    Sub CountdownToATimeAlreadyPassedCountsToTomorrow()
        Dim main = StartMain()
        main.RadioButtonCountdownTo.Checked = True
        ' The target is a minute back, less its dropped fraction of a second, so the time until it
        ' comes round tomorrow is just under 23:59:00 and shows as 23:58:5x.
        main.TextBoxCountdownTo.Text = DateTime.Now.AddMinutes(-1).ToString("HH:mm:ss")
        main.ButtonStartTimer.PerformClick()
        Assert.True(Pump(1500, Function() main.TextboxDisplayTimer.Text.StartsWith("23:58:5")))
    End Sub

    <Fact>
    Sub RowsBesideTheExeLoadAtStartAndStepNoFurtherThanTheEnds()
        ' XlsxPath is the file beside the exe that the program loads at start.
        WriteXlsx(XlsxPath, {"Opening", "00:05:00"}, {"Keynote", "00:20:00"})
        Dim main = StartMain()
        Assert.Equal("Opening", main.LabelExcelTitle.Text)
        main.xlsx_prev.PerformClick()
        Assert.Equal("Opening", main.LabelExcelTitle.Text)
        ' A notch down steps forward to Keynote, so the Next click below, already at the last row,
        ' keeps Keynote, whose time also fills Countdown-to.
        Wheel(main.LabelExcelTitle, -120)
        main.xlsx_next.PerformClick()
        Assert.Equal({"Keynote", "00:20:00"}, {main.LabelExcelTitle.Text, main.TextBoxCountdownTo.Text})
    End Sub

    <Fact>
    Sub ABrokenSpreadsheetGivesAnErrorMessage()
        ' Content that is not a workbook gives a single Error message box at start.
        File.WriteAllText(XlsxPath, "not a workbook")
        StartMain()
        Assert.Equal({"MessageBoxForm: Error"}, Dialogs)
    End Sub

    <Fact>
    Sub EveryThirtyFirstRunShowsTheDonationFormWithTheLinkCopied()
        ' The first start reads 30 and saves 31 without any dialog.
        StartMain("{""General"":{""NumberOfRuns"":30}}").Close()
        Assert.Empty(Dialogs)
        ' With no JSON given, this start reads the saved 31, shows the donation form and saves 32.
        StartMain()
        Assert.Equal({"UpdateForm: Donation"}, Dialogs)
        Assert.Equal("https://donate.example/timer", Clipboard.GetText())
        Assert.Equal(32, Saved()("General")("NumberOfRuns").GetValue(Of Integer))
    End Sub

    <Fact>
    Sub TitleBarDragMovesTheForm()
        Dim main = StartMain()
        Dim start = main.Location
        Dim title = main.Controls("CustomTitleBar").Controls("TitleLabel")
        ' Press at (10,10), move to (60,30): CreateCustomTitleBar moves the form by the
        ' difference, 50 right and 20 down.
        Mouse(title, "OnMouseDown", MouseButtons.Left, 10, 10)
        Mouse(title, "OnMouseMove", MouseButtons.Left, 60, 30)
        Assert.Equal(start + New Size(50, 20), main.Location)
    End Sub

    <Fact>
    Sub DisplayPositionIsSavedAfterArrowKeysAndDrag()
        Dim main = StartMain()
        main.Kijelzo_button.PerformClick()
        Dim display = Application.OpenForms.OfType(Of GoStreamTimer_Display)().Single()
        ' From 660,470, Shift+Right moves the label 10 to the right and Up moves it 1 up, giving
        ' 670,469.
        Raise(display, "OnKeyDown", New KeyEventArgs(Keys.Right Or Keys.Shift))
        Raise(display, "OnKeyDown", New KeyEventArgs(Keys.Up))
        ' The position reaches the file only after a delay, so the test waits for 670 to appear in
        ' it.
        Assert.True(Pump(1000, Function() File.ReadAllText(JsonPath).Contains("670")))
        Assert.Equal({670, 469}, {Saved()("Timer")("XPosition").GetValue(Of Integer), Saved()("Timer")("YPosition").GetValue(Of Integer)})

        main.AlignCentre_aktiv = True
        Mouse(display.LabelTimer, "OnMouseDown", MouseButtons.Left, 5, 5)
        ' Dragging from (5,5) to (25,15) adds 20 and 10, giving 690,479 once the button is
        ' released, and turns centring off.
        Mouse(display.LabelTimer, "OnMouseMove", MouseButtons.Left, 25, 15)
        Mouse(display.LabelTimer, "OnMouseUp", MouseButtons.Left, 25, 15)
        Assert.Equal({690, 479}, {Saved()("Timer")("XPosition").GetValue(Of Integer), Saved()("Timer")("YPosition").GetValue(Of Integer)})
        Assert.False(main.AlignCentre_aktiv)
    End Sub

    <Fact>
    Sub SavedCentringAndFlashingApplyAfterARestart()
        Dim main = StartMain("{""Timer"":{""AlignCentre"":true,""TimerFlashes"":true}}")
        main.Kijelzo_button.PerformClick()
        Dim display = Application.OpenForms.OfType(Of GoStreamTimer_Display)().Single()
        Assert.Equal((display.Width - display.LabelTimer.Width) \ 2, display.LabelTimer.Left)
        main.TextBoxTimer.Text = "00:00:01"
        main.ButtonStartTimer.PerformClick()
        ' The one-second countdown reaches zero within the wait, and the flashing hides the label.
        Assert.True(Pump(3000, Function() Not display.LabelTimer.Visible))
    End Sub

    <Fact>
    Sub SpeedAndRefreshBoxesTakeTheWheelAndEnterWithinTheirBounds()
        Dim main = StartMain()
        Dim settings = OpenSettings(main)
        Dim countdown = CType(Field(main, "countdownTimer"), Timer)
        settings.TextBoxTimerSpeed.Text = "100.4"
        Raise(settings.TextBoxTimerSpeed, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        ' 996 and the 500 below are 100000 divided by the speeds 100.4 and 200, with the fraction
        ' dropped.
        Assert.Equal(996, countdown.Interval)
        settings.TextBoxTimerSpeed.Text = "250"
        Raise(settings.TextBoxTimerSpeed, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Wheel(settings.TextBoxTimerSpeed, 120)
        ' 250 is cut to the top of 200.0, and a notch up at the top stays there.
        Assert.Equal({"200.0", "500"}, {settings.TextBoxTimerSpeed.Text, countdown.Interval.ToString()})

        Wheel(settings.TextBox_background_refresh, -120)
        Assert.Equal(950, main.Hatterfrissites_gyakorisag_adat)
        settings.TextBox_background_refresh.Text = "100"
        Raise(settings.TextBox_background_refresh, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        ' One notch down gave 950; 100 lies below the bottom and is raised to 500.
        Assert.Equal(500, main.Hatterfrissites_gyakorisag_adat)
        settings.TextBox_background_refresh.Text = "1,5"
        Raise(settings.TextBox_background_refresh, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        ' A comma as decimal separator is rejected with an Error message box.
        Assert.Equal({"MessageBoxForm: Error"}, Dialogs)
    End Sub

    <Fact>
    Sub BackgroundImageAndColourReachTheDisplayAndRefresh()
        Dim image = Path.Combine(Directory.CreateDirectory(Path.Combine(Dir, "images")).FullName, "background.png")
        Using bmp As New Bitmap(4, 4) : bmp.Save(image, ImageFormat.Png) : End Using
        Dim main = StartMain()
        main.Kijelzo_button.PerformClick()
        Dim display = Application.OpenForms.OfType(Of GoStreamTimer_Display)().Single()
        Dim settings = OpenSettings(main)
        OnDialog = PickFile(image)
        settings.btnSelectImage.PerformClick()
        Assert.Equal(image, Saved()("Timer")("SelectedImage").GetValue(Of String))
        Assert.Equal(4, display.PictureBox1.BackgroundImage.Width)

        settings.UC_Togglelabel_background_frissites.Checked = True
        Using bmp As New Bitmap(8, 8) : bmp.Save(image, ImageFormat.Png) : End Using
        ' The write time is moved a minute ahead so the rewritten file counts as changed.
        File.SetLastWriteTime(image, Date.Now.AddMinutes(1))
        ' With refresh on, the display reloads the image, now 8 pixels wide, within the wait.
        Assert.True(Pump(2500, Function() display.PictureBox1.BackgroundImage.Width = 8))
        settings.UC_Togglelabel_background_frissites.Checked = False

        settings.btnClearImage.PerformClick()
        Assert.Null(display.PictureBox1.BackgroundImage)
        Assert.Equal("", Saved()("Timer")("SelectedImage").GetValue(Of String))
    End Sub

    <Fact>
    Sub SettingsHaveDefaultsAndKeepWhatIsSaved()
        Dim file = Path.Combine(Dir, "settings-test.json")
        ' Deleting the file first makes every value read below a default.
        IO.File.Delete(file)
        Dim settings As New TimerSettingsManager(file)
        ' The colours are compared as signed ARGB ints, and 660 is the fallback passed to
        ' GetInteger, not a stored value.
        Assert.Equal({"Arial", "100", "-1", "-16777216", "1", "660"},
                     {settings.FontFamily, settings.FontSize.ToString(), settings.FontColor.ToArgb().ToString(),
                      settings.PictureBoxBackColor.ToArgb().ToString(), settings.NumberOfRuns.ToString(), settings.GetInteger("XPosition", 660).ToString()})
        settings.FontSize = 150
        settings.FontColor = Color.Red
        settings.SetInteger("XPosition", 12)
        settings.MmssToggle = True
        settings.Save()
        ' A second manager on the same file gets back every value the first one saved.
        Dim again As New TimerSettingsManager(file)
        Assert.Equal({"150", Color.Red.ToArgb().ToString(), "12", "True"},
                     {again.FontSize.ToString(), again.FontColor.ToArgb().ToString(), again.GetInteger("XPosition").ToString(), again.MmssToggle.ToString()})
    End Sub
End Class
