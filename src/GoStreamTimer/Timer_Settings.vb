' Settings window for a timer display that edits a shared TimerSettingsManager and copies each
' change onto the main form's live fields. Font, colors, background image, alignment and flashing
' are persisted through Settings, while the speed and background-refresh numbers go straight to
' MainForm. A .gtzip archive is read to list its TextBlock names, and a local HTTP server is
' queried for projects, cues and editable cue elements, which can then be shown, hidden or
' updated. The loading flag is raised while Load and the refresh button fill the controls, so
' handlers that save or push values stay quiet until the restored state is in place. The project,
' cue and element combo boxes form a chain: choosing a project refills the cues, and choosing a
' cue refills the elements.
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json

Namespace GoStreamTimer
Public Class Timer_Settings
    ''' <summary>
    ''' Persistent store. Most handlers below set one property on it and then call Save at once, so
    ''' each change is written on its own.
    ''' </summary>
    Property Settings As TimerSettingsManager
    ''' <summary>
    ''' Receives live copies of the values edited here. It is used without a null check in several
    ''' handlers, so it must be set before the form loads.
    ''' </summary>
    Property MainForm As GoStreamTimer
    ''' <summary>
    ''' Starts True so that change events raised while the controls are first filled are ignored.
    ''' Load and the refresh button clear it only after their restore steps finish.
    ''' </summary>
    Private loading As Boolean = True

    ''' <summary>
    ''' The font color picked in the dialog, held here until SaveSettings copies it into Settings.
    ''' </summary>
    Dim SelectedColor As Color
    Property GtzipPath As String = "Click to load"
    Property SelectedTextBlock As String
    ''' <summary>
    ''' Scrolls the archive file name through LabelGtzipPath when the name is wider than the label.
    ''' Its interval and start are set at the end of Load.
    ''' </summary>
    Private WithEvents MarqueeTimer As New Timer()

    ''' <summary>
    ''' Project JSON keyed by project id, filled by LoadH2RProjectsAsync. Values are cloned, so they
    ''' stay usable after the parsed document is gone.
    ''' </summary>
    Dim projectDict As New Dictionary(Of String, JsonElement)()
    ''' <summary>
    ''' Cues of the currently selected project only, keyed by cue id. It is cleared and rebuilt
    ''' whenever the project changes.
    ''' </summary>
    Dim cueDict As New Dictionary(Of String, JsonElement)()
    ''' <summary>
    ''' Only cues whose "type" is one of these strings are listed. A cue without a type reads as an
    ''' empty string and is skipped.
    ''' </summary>
    Dim cueTypesFilter As New List(Of String) From {"utility_large_text", "message"}
    ''' <summary>
    ''' Number of leading characters of marqueeText rotated to the end on the next tick.
    ''' </summary>
    Private marqueeOffset As Integer = 0
    Private marqueeText As String = ""
    ''' <summary>
    ''' Rotates the text by one character per tick. With "abcdef" at offset 2 the label shows "cdef
    ''' ab". At offset 6 it shows "   abcdef", and the next tick goes past the length and wraps to
    ''' 0. When the name fits, the label shows it unscrolled.
    ''' </summary>
    Private Sub MarqueeTimer_Tick(sender As Object, e As EventArgs) Handles MarqueeTimer.Tick
        Dim fullWidth As Integer = TextRenderer.MeasureText(marqueeText, LabelGtzipPath.Font).Width
        Dim labelWidth As Integer = LabelGtzipPath.Width

        If fullWidth > labelWidth Then
            marqueeOffset += 1
            If marqueeOffset > marqueeText.Length Then marqueeOffset = 0
            Dim displayText As String = marqueeText.Substring(marqueeOffset) & "   " & marqueeText.Substring(0, marqueeOffset)
            LabelGtzipPath.Text = displayText
        Else
            LabelGtzipPath.Text = marqueeText
        End If
    End Sub

    ''' <summary>
    ''' Fills the display controls from Settings. It runs from Load while loading is True, so
    ''' assigning these values does not trigger saves.
    ''' </summary>
    Private Sub InitTimerSettings()
        cmbFontFamily.Items.AddRange(FontFamily.Families.Select(Function(f) f.Name).ToArray())
        ' A stored family that is not installed leaves no selection. SaveSettings then keeps the
        ' stored family.
        cmbFontFamily.SelectedItem = Settings.FontFamily
        numFontSize.Value = Settings.FontSize
        SelectedColor = Settings.FontColor
        BtnColorPicker.BackColor = SelectedColor
        btnPictureBoxColor.BackColor = Settings.PictureBoxBackColor

        ' An empty image path is the "no image" state, which btnClearImage_Click also produces.
        If String.IsNullOrEmpty(Settings.SelectedImage) Then
            btnSelectImage.Text = "Select image"
        Else
            btnSelectImage.Text = System.IO.Path.GetFileName(Settings.SelectedImage)
        End If

        UC_Togglelabel_TimerCentre.Checked = Settings.AlignCentre
        UC_Togglelabel_FlashesTimer.Checked = Settings.TimerFlashes
    End Sub

    Private Sub InitvMixSettings()
        If Not String.IsNullOrEmpty(Settings.GtzipPath) Then
            If File.Exists(Settings.GtzipPath) Then
            End If
        End If

        ' The saved text block is restored only if the archive still exists and still contains a
        ' block of that name. Because loading is True here, LoadTextBlockNames skips its keyword
        ' auto-selection and leaves the choice to this step.
        If Not String.IsNullOrEmpty(Settings.GtzipPath) AndAlso File.Exists(Settings.GtzipPath) Then
            LoadTextBlockNames(Settings.GtzipPath)
            If Not String.IsNullOrEmpty(Settings.SelectedTextBlock) AndAlso TextBlockComboBox.Items.Contains(Settings.SelectedTextBlock) Then
                TextBlockComboBox.SelectedItem = Settings.SelectedTextBlock
            End If
        End If

        UC_Togglelabel_vMixmmss.Checked = Settings.MmssToggle
        ' The enable toggle is read from MainForm's live flag, not from Settings.
        UC_Togglelabel_vMixEnable.Checked = MainForm.VMixEnableToggle_aktiv
    End Sub

    ''' <summary>
    ''' Outside loading, it persists the chosen block name, hands it to MainForm and asks MainForm
    ''' to refresh. It also runs when LoadTextBlockNames auto-selects a block after a new archive is
    ''' picked.
    ''' </summary>
    Private Sub TextBlockComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TextBlockComboBox.SelectedIndexChanged
        If Not loading Then
            Settings.SelectedTextBlock = TextBlockComboBox.SelectedItem.ToString()
            Settings.Save()
            MainForm.SelectedTextBlock_adat = TextBlockComboBox.SelectedItem.ToString()
            If MainForm IsNot Nothing Then MainForm.FrissitKijelzoFormot()
        End If
    End Sub

    Private Sub UC_Togglelabel_vMixmmss_CheckedChanged(sender As Object, e As EventArgs) Handles UC_Togglelabel_vMixmmss.CheckedChanged
        If Not loading Then
            Settings.MmssToggle = UC_Togglelabel_vMixmmss.Checked
            Settings.Save()
            MainForm.MmssToggle_aktiv = UC_Togglelabel_vMixmmss.Checked
        End If
    End Sub

    ''' <summary>
    ''' This toggle and the enable toggle below have no loading guard. H2Ratvetel writes MainForm's
    ''' own values back into them, so the round trip leaves MainForm unchanged.
    ''' </summary>
    Private Sub UC_Togglelabel_H2Rmmss_CheckedChanged(sender As Object, e As EventArgs) Handles UC_Togglelabel_H2Rmmss.CheckedChanged
        MainForm.H2RMmssToggle_aktiv = UC_Togglelabel_H2Rmmss.Checked
    End Sub

    Private Sub UC_Togglelabel_TimerCentre_CheckedChanged(sender As Object, e As EventArgs) Handles UC_Togglelabel_TimerCentre.CheckedChanged
        If Not loading Then
            Settings.AlignCentre = UC_Togglelabel_TimerCentre.Checked
            Settings.Save()
            MainForm.AlignCentre_aktiv = UC_Togglelabel_TimerCentre.Checked
            MainForm.FrissitKijelzoFormot()
        End If
    End Sub

    Private Sub UC_Togglelabel_FlashesTimer_CheckedChanged(sender As Object, e As EventArgs) Handles UC_Togglelabel_FlashesTimer.CheckedChanged
        If Not loading Then
            Settings.TimerFlashes = UC_Togglelabel_FlashesTimer.Checked
            Settings.Save()
            MainForm.TimerFlashes_aktiv = UC_Togglelabel_FlashesTimer.Checked
        End If
    End Sub

    ''' <summary>
    ''' Starting or stopping MainForm's check timer comes first. When disabled, the status box is
    ''' set to a red "x" at once so it does not keep showing the last state.
    ''' </summary>
    Private Sub UC_Togglelabel_vMixEnable_CheckedChanged(sender As Object, e As EventArgs) Handles UC_Togglelabel_vMixEnable.CheckedChanged
        If Not loading Then

            If UC_Togglelabel_vMixEnable.Checked Then
                MainForm.vMixCheckTimer.Start()
            Else
                MainForm.vMixCheckTimer.Stop()
                MainForm.TextBoxvMix.Text = "x"
                MainForm.TextBoxvMix.BackColor = Color.Red
            End If

            Settings.vMixEnableToggle = UC_Togglelabel_vMixEnable.Checked
            Settings.Save()
            MainForm.Validate()
            MainForm.VMixEnableToggle_aktiv = UC_Togglelabel_vMixEnable.Checked
        End If
    End Sub

    Private Sub UC_Togglelabel_H2REnable_CheckedChanged(sender As Object, e As EventArgs) Handles UC_Togglelabel_H2REnable.CheckedChanged
        MainForm.H2REnableToggle_aktiv = UC_Togglelabel_H2REnable.Checked
    End Sub

    ''' <summary>
    ''' The text labels beside the toggles flip them, and the toggles' CheckedChanged handlers then
    ''' do the saving.
    ''' </summary>
    Private Sub Label_flashes_Click(sender As Object, e As EventArgs) Handles Label_flashes.Click
        UC_Togglelabel_FlashesTimer.Checked = Not UC_Togglelabel_FlashesTimer.Checked
    End Sub

    Private Sub Label_centre_Click(sender As Object, e As EventArgs) Handles Label_centre.Click
        UC_Togglelabel_TimerCentre.Checked = Not UC_Togglelabel_TimerCentre.Checked
    End Sub

    Private Sub Label_vMix_Click(sender As Object, e As EventArgs) Handles Label_vMix.Click
        UC_Togglelabel_vMixEnable.Checked = Not UC_Togglelabel_vMixEnable.Checked
    End Sub

    Private Sub Label_mmss_Click(sender As Object, e As EventArgs) Handles Label_mmss.Click
        UC_Togglelabel_vMixmmss.Checked = Not UC_Togglelabel_vMixmmss.Checked
    End Sub

    ''' <summary>
    ''' Clicking the caption opens the same file dialog as clicking the path label.
    ''' </summary>
    Private Sub Labelgtzip_Click(sender As Object, e As EventArgs) Handles Labelgtzip.Click
        LabelGtzipPath_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Nudges the speed percentage by 0.1, or by 10 with Shift held, then clamps it to 50–200.
    ''' Unparsable text starts from 100. For example, "199.5" with Shift and wheel up gives 209.5,
    ''' which is clamped to "200.0".
    ''' </summary>
    Private Sub TextBoxTimerSpeed_MouseWheel(sender As Object, e As MouseEventArgs) Handles TextBoxTimerSpeed.MouseWheel
        Dim currentValue As Double
        If TryParseSpeed(TextBoxTimerSpeed.Text, currentValue) = False Then
            currentValue = 100
        End If

        Dim [step] As Double
        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            [step] = 10
        Else
            [step] = 0.1
        End If

        If e.Delta > 0 Then
            currentValue += [step]
        ElseIf e.Delta < 0 Then
            currentValue -= [step]
        End If

        Dim newValue As Double = Math.Max(50, Math.Min(200, currentValue))
        ' The "0.0" format uses the current culture, so the decimal mark may be a comma.
        ' TryParseSpeed accepts either mark, so the value still reads back.
        TextBoxTimerSpeed.Text = newValue.ToString("0.0")
        TextBoxTimerSpeed.SelectionStart = TextBoxTimerSpeed.Text.Length

        MainForm.TimerSpeed_adat = newValue
        MainForm.SetTimerInterval()

        ' Marking the wheel event handled stops the default wheel handling, so the surrounding
        ' form does not scroll while the value changes.
        If TypeOf e Is HandledMouseEventArgs Then CType(e, HandledMouseEventArgs).Handled = True
    End Sub


    ''' <summary>
    ''' Lets through digits, backspace and a single decimal mark, where "." and "," count as the
    ''' same mark. With "12.5" in the box, a typed "," is rejected.
    ''' </summary>
    Private Sub TextBoxTimerSpeed_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxTimerSpeed.KeyPress
        Dim txtBox As TextBox = CType(sender, TextBox)

        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> ControlChars.Back Then
            If e.KeyChar = "."c OrElse
           e.KeyChar = ","c Then

                If txtBox.Text.Contains(".") OrElse txtBox.Text.Contains(",") Then
                    e.Handled = True
                End If
            Else
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' KeyPress lets either '.' or ',' through as the decimal mark; both are read as one.
    ''' </summary>
    Private Shared Function TryParseSpeed(text As String, ByRef value As Double) As Boolean
        Return Double.TryParse(text.Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value)
    End Function

    ''' <summary>
    ''' Enter applies typed or pasted text. SuppressKeyPress keeps the Enter character out of the
    ''' box and out of the KeyPress filter.
    ''' </summary>
    Private Sub TextBoxTimerSpeed_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxTimerSpeed.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True

            Dim currentValue As Double
            If TryParseSpeed(TextBoxTimerSpeed.Text, currentValue) Then

                ' Typed values get the same 50–200 clamp as the wheel. For example, 30 becomes
                ' 50.0.
                Dim newValue As Double = Math.Max(50, Math.Min(200, currentValue))

                TextBoxTimerSpeed.Text = newValue.ToString("0.0")
                TextBoxTimerSpeed.SelectionStart = TextBoxTimerSpeed.Text.Length

                MainForm.TimerSpeed_adat = newValue
                MainForm.SetTimerInterval()
            Else
                ' On a parse failure nothing is pushed to MainForm. The text is selected so the
                ' user can retype it.
                MessageBox.Show("Invalid number format.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TextBoxTimerSpeed.SelectAll()
                TextBoxTimerSpeed.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes font family, size and color in one go. It is shared by the font combo, size box and
    ''' color picker, so any one change also saves the other two current values.
    ''' </summary>
    Private Sub SaveSettings()
        If cmbFontFamily.SelectedItem IsNot Nothing Then Settings.FontFamily = cmbFontFamily.SelectedItem.ToString()
        ' Convert.ToInt32 on a Decimal rounds to the nearest whole number.
        Settings.FontSize = Convert.ToInt32(numFontSize.Value)
        Settings.FontColor = SelectedColor
        Settings.Save()
        If MainForm IsNot Nothing Then MainForm.FrissitKijelzoFormot()
    End Sub

    ''' <summary>
    ''' After a file is picked, the path is saved, handed to MainForm and used to rebuild the text
    ''' block list. Setting marqueeText first makes the ticker scroll the new name; the ticker later
    ''' replaces the label text set at the end.
    ''' </summary>
    Private Sub LabelGtzipPath_Click(sender As Object, e As EventArgs) Handles LabelGtzipPath.Click
        Using openFileDialog As New OpenFileDialog()
            openFileDialog.Filter = "GTZip files (*.gtzip)|*.gtzip"
            openFileDialog.Title = "Válassz egy GTZip fájlt"

            If openFileDialog.ShowDialog() = DialogResult.OK Then
                Dim selectedGtzipPath As String = openFileDialog.FileName
                marqueeText = Path.GetFileName(selectedGtzipPath)
                Settings.GtzipPath = selectedGtzipPath
                Settings.Save()
                MainForm.GtzipPath_adat = selectedGtzipPath
                MainForm.GtzipFajlnev_adat = System.IO.Path.GetFileName(Settings.GtzipPath)
                LoadTextBlockNames(selectedGtzipPath)
                LabelGtzipPath.Text = System.IO.Path.GetFileName(Settings.GtzipPath)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Lists the Name attribute of every TextBlock element in the archive's document.xml. Outside
    ''' loading, it also picks a likely timer block. The list is cleared first, so a failed read
    ''' leaves it empty or partly filled.
    ''' </summary>
    Private Sub LoadTextBlockNames(gtzipPath As String)
        TextBlockComboBox.Items.Clear()

        Try
            Using archive As ZipArchive = ZipFile.OpenRead(gtzipPath)
                ' Matches on the entry's file name, so a document.xml in any folder of the archive
                ' is accepted, and the first one found wins.
                Dim docEntry As ZipArchiveEntry = archive.Entries.FirstOrDefault(Function(en) en.Name.Equals("document.xml", StringComparison.OrdinalIgnoreCase))
                If docEntry Is Nothing Then
                    MessageBox.Show("No document.xml found in the zip file..", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If

                ' The entry is copied into a seekable memory stream because the encoding check
                ' reads the first bytes and the stream must then be rewound for the full read.
                Using ms As New MemoryStream()
                    docEntry.Open().CopyTo(ms)

                    ms.Position = 0
                    Dim encodingToUse = DetectEncoding(ms)

                    ms.Position = 0
                    Dim xmlContent As String = New StreamReader(ms, encodingToUse).ReadToEnd()

                    Dim xmlDoc = XDocument.Parse(xmlContent)
                    ' Elements are matched by local name, so a namespace prefix does not matter.
                    ' Blocks without a Name, or with an empty one, are dropped, and duplicate
                    ' names are kept.
                    Dim textBlockNames = xmlDoc.Descendants().Where(Function(x) x.Name.LocalName = "TextBlock").
                                        Select(Function(x) x.Attribute("Name")?.Value).
                                        Where(Function(n) Not String.IsNullOrEmpty(n)).
                                        ToList()

                    For Each name As String In textBlockNames
                        TextBlockComboBox.Items.Add(name)
                    Next


                    ' Keywords are tried in order, and the first keyword with any match wins. For
                    ' example, with names "Clock timer" and "Timer", the key "Timer" is tried
                    ' first and picks "Timer" at index 1, even though "Clock timer" comes earlier.
                    ' Contains is case-sensitive, so both spellings are listed.
                    If loading = False Then
                        Dim searchKeywords As String() = New String() {"Timer", "timer", "Time", "time", "Stopper", "stopper"}
                        Dim matchIndex As Integer = -1

                        For Each key In searchKeywords
                            matchIndex = textBlockNames.FindIndex(Function(nm) nm.Contains(key))
                            If matchIndex >= 0 Then Exit For
                        Next

                        ' If no keyword matches, the first block is chosen. Setting SelectedIndex
                        ' raises the combo's handler, which saves the choice.
                        If matchIndex < 0 AndAlso textBlockNames.Count > 0 Then matchIndex = 0

                        If matchIndex >= 0 Then TextBlockComboBox.SelectedIndex = matchIndex
                    End If


                End Using
            End Using
        Catch ex As Exception
            ' Any failure, such as an unreadable zip or malformed XML, is reported here rather
            ' than thrown to the click handler.
            MessageBox.Show("Error processing GTZip: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads up to four bytes from the current position. A UTF-16 little- or big-endian byte order
    ''' mark selects that encoding, and anything else is read as UTF-8. Bytes missing from a short
    ''' stream stay zero and also fall to UTF-8.
    ''' </summary>
    Private Function DetectEncoding(ms As MemoryStream) As Encoding
        Dim byteOrderMark(3) As Byte
        ms.Read(byteOrderMark, 0, 4)

        If byteOrderMark(0) = &HFF AndAlso byteOrderMark(1) = &HFE Then
            Return Encoding.Unicode
        ElseIf byteOrderMark(0) = &HFE AndAlso byteOrderMark(1) = &HFF Then
            Return Encoding.BigEndianUnicode
        ElseIf byteOrderMark(0) = &HEF AndAlso byteOrderMark(1) = &HBB Then
            Dim thirdByte As Byte = byteOrderMark(2)
            Return Encoding.UTF8
        Else
            Return Encoding.UTF8
        End If
    End Function

    ''' <summary>
    ''' Font changes save immediately unless the controls are being filled from Settings.
    ''' </summary>
    Private Sub CmbFontFamily_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFontFamily.SelectedIndexChanged
        If Not loading Then SaveSettings()
    End Sub

    Private Sub NumFontSize_ValueChanged(sender As Object, e As EventArgs) Handles numFontSize.ValueChanged
        If Not loading Then SaveSettings()
    End Sub

    Private Sub BtnColorPicker_Click(sender As Object, e As EventArgs) Handles BtnColorPicker.Click
        ' The dialog opens on the current color. Cancelling leaves both the button and Settings
        ' unchanged.
        Using colorDialog As New ColorDialog() With {.Color = SelectedColor}
            If colorDialog.ShowDialog() = DialogResult.OK Then
                SelectedColor = colorDialog.Color
                BtnColorPicker.BackColor = SelectedColor
                SaveSettings()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Only the full path is stored. The button shows just the file name, as InitTimerSettings does
    ''' on load.
    ''' </summary>
    Private Sub BtnSelectImage_Click(sender As Object, e As EventArgs) Handles btnSelectImage.Click
        Using openFileDialog As New OpenFileDialog()
            openFileDialog.Filter = "Image Files (*.jpg;*.png)|*.jpg;*.png"
            openFileDialog.Title = "Válassz egy képet"

            If openFileDialog.ShowDialog() = DialogResult.OK Then
                Settings.SelectedImage = openFileDialog.FileName
                Settings.Save()
                btnSelectImage.Text = System.IO.Path.GetFileName(openFileDialog.FileName)
                If MainForm IsNot Nothing Then MainForm.FrissitKijelzoFormot()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The background color goes to Settings and the button swatch without touching SelectedColor,
    ''' which holds the font color.
    ''' </summary>
    Private Sub btnPictureBoxColor_Click(sender As Object, e As EventArgs) Handles btnPictureBoxColor.Click
        Using colorDialog As New ColorDialog()
            If colorDialog.ShowDialog() = DialogResult.OK Then
                btnPictureBoxColor.BackColor = colorDialog.Color
                Settings.PictureBoxBackColor = colorDialog.Color
                Settings.Save()
                MainForm.FrissitKijelzoFormot()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Stores an empty path, the same state InitTimerSettings treats as no image.
    ''' </summary>
    Private Sub btnClearImage_Click(sender As Object, e As EventArgs) Handles btnClearImage.Click
        Settings.SelectedImage = String.Empty
        Settings.Save()
        btnSelectImage.Text = "Select image"
        If MainForm IsNot Nothing Then MainForm.FrissitKijelzoFormot()
    End Sub

    ''' <summary>
    ''' Same wheel scheme as the speed box, on whole numbers: steps of 50, or 1000 with Shift,
    ''' clamped to 500–9000. Unparsable text starts from 1000. For example, 8800 with Shift and
    ''' wheel up gives 9800, which is clamped to 9000.
    ''' </summary>
    Private Sub TextBox_background_refresh_MouseWheel(sender As Object, e As MouseEventArgs) Handles TextBox_background_refresh.MouseWheel
        Dim currentValue As Integer
        If Integer.TryParse(TextBox_background_refresh.Text, currentValue) = False Then
            currentValue = 1000
        End If

        Dim [step] As Integer
        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            [step] = 1000
        Else
            [step] = 50
        End If

        If e.Delta > 0 Then
            currentValue += [step]
        ElseIf e.Delta < 0 Then
            currentValue -= [step]
        End If


        Dim newValue As Integer = Math.Max(500, Math.Min(9000, currentValue))
        TextBox_background_refresh.Text = newValue.ToString("0")
        TextBox_background_refresh.SelectionStart = TextBox_background_refresh.Text.Length

        MainForm.Hatterfrissites_gyakorisag_adat = newValue

        If TypeOf e Is HandledMouseEventArgs Then CType(e, HandledMouseEventArgs).Handled = True
    End Sub

    ''' <summary>
    ''' Same character filter as the speed box.
    ''' </summary>
    Private Sub TextBox_background_refresh_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox_background_refresh.KeyPress
        Dim txtBox As TextBox = CType(sender, TextBox)

        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> ControlChars.Back Then
            If e.KeyChar = "."c OrElse
           e.KeyChar = ","c Then

                If txtBox.Text.Contains(".") OrElse txtBox.Text.Contains(",") Then
                    e.Handled = True
                End If
            Else
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter parses the text with Integer.TryParse, clamps it to 500–9000, shows the clamped value
    ''' and pushes it to MainForm.
    ''' </summary>
    Private Sub TextBox_background_refresh_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_background_refresh.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Dim currentValue As Integer
            If Integer.TryParse(TextBox_background_refresh.Text, currentValue) Then

                Dim newValue As Integer = Math.Max(500, Math.Min(9000, currentValue))

                TextBox_background_refresh.Text = newValue.ToString("0")
                TextBox_background_refresh.SelectionStart = TextBox_background_refresh.Text.Length

                MainForm.Hatterfrissites_gyakorisag_adat = newValue
                MainForm.SetTimerInterval()
            Else
                MessageBox.Show("Invalid number format.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TextBox_background_refresh.SelectAll()
                TextBox_background_refresh.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' There is no loading guard here, so the assignment in Load already starts or stops the
    ''' updater whenever it changes the toggle's state.
    ''' </summary>
    Private Sub UC_Togglelabel_background_frissites_CheckedChanged(sender As Object, e As EventArgs) Handles UC_Togglelabel_background_frissites.CheckedChanged
        If UC_Togglelabel_background_frissites.Checked Then
            MainForm.StartBackgroundImageUpdaterAsync()
        Else
            MainForm.StopBackgroundImageUpdater()
        End If
    End Sub

    ''' <summary>
    ''' One tooltip instance is reused for each hover, so repeated hovers replace the shown text.
    ''' </summary>
    Dim toolTip As New ToolTip()
    Private Sub LabelSpeed_MouseHover(sender As Object, e As EventArgs) Handles LabelSpeed.MouseHover
        ' Shown for 2000 ms, offset from the label. The figures follow from a 60-minute hour: 1.7%
        ' of 60 is about 1 minute, and 5.0% of 60 is 3 minutes.
        toolTip.Show(" 1.7% difference = 1 minute in 1 hour" & vbCrLf &
                     " 3.4% difference = 2 minute in 1 hour " & vbCrLf &
                     " 5.0% difference = 3 minute in 1 hour " & vbCrLf &
                      " Use Shift + scroll to adjust faster", LabelSpeed, 15, -10, 2000)
    End Sub


    ''' <summary>
    ''' Restores MainForm's stored project, cue and element into the combos. The order matters:
    ''' selecting the project rebuilds the cue list, and selecting the cue rebuilds the element
    ''' list, so each match must run after the list it searches is filled. An id that is not found
    ''' keeps the first-item default chosen by those handlers.
    ''' </summary>
    Private Sub H2Ratvetel()
        If Not String.IsNullOrWhiteSpace(MainForm.H2RprojektID) Then

            For i As Integer = 0 To ComboBoxH2Rprojects.Items.Count - 1
                Dim text As String = ComboBoxH2Rprojects.Items(i).ToString()
                ' Items read either "id (name)" or a bare id. Requiring the trailing space stops
                ' id "ab" from matching an item "abc (x)".
                If text.StartsWith(MainForm.H2RprojektID & " ") OrElse text = MainForm.H2RprojektID Then
                    ComboBoxH2Rprojects.SelectedIndex = i
                    Exit For
                End If
            Next

            For i As Integer = 0 To CuesCombobox.Items.Count - 1
                Dim txt As String = CuesCombobox.Items(i).ToString()
                If txt.StartsWith(MainForm.H2Rgrafika & " ") OrElse txt = MainForm.H2Rgrafika Then
                    CuesCombobox.SelectedIndex = i
                    Exit For
                End If
            Next

            For i As Integer = 0 To ElementsCombobox.Items.Count - 1
                If ElementsCombobox.Items(i).ToString() = MainForm.H2Rgrafika_tartalomtipus Then
                    ElementsCombobox.SelectedIndex = i
                    Exit For
                End If
            Next
            UC_Togglelabel_H2Rmmss.Checked = MainForm.H2RMmssToggle_aktiv
            UC_Togglelabel_H2REnable.Checked = MainForm.H2REnableToggle_aktiv
        End If
    End Sub

    ''' <summary>
    ''' The project id is the text before the first space, matching the "id (name)" format built in
    ''' LoadH2RProjectsAsync. Its cues are rebuilt from the cached JSON instead of being fetched
    ''' again.
    ''' </summary>
    Private Sub ComboBoxH2Rprojects_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxH2Rprojects.SelectedIndexChanged
        If ComboBoxH2Rprojects.SelectedItem Is Nothing Then Return

        Dim selectedText As String = ComboBoxH2Rprojects.SelectedItem.ToString()
        Dim projectID As String = selectedText.Split(" "c)(0)

        If projectDict.ContainsKey(projectID) Then
            Dim projectData As JsonElement = projectDict(projectID)

            cueDict.Clear()
            CuesCombobox.Items.Clear()
            Dim cuesArray As JsonElement
            If projectData.TryGetProperty("cues", cuesArray) AndAlso cuesArray.ValueKind = JsonValueKind.Array Then

                For Each cueObj In cuesArray.EnumerateArray()

                    Dim cueType As String = ""
                    Dim typ As JsonElement
                    If cueObj.TryGetProperty("type", typ) Then
                        cueType = typ.GetString()
                    End If

                    If cueTypesFilter.Contains(cueType) Then
                        Dim cueID As String = ""
                        Dim idVal As JsonElement
                        If cueObj.TryGetProperty("id", idVal) Then
                            cueID = idVal.GetString()
                        End If

                        Dim cueLabel As String = ""
                        Dim labelVal As JsonElement
                        If cueObj.TryGetProperty("label", labelVal) Then
                            cueLabel = labelVal.GetString()
                        End If

                        ' On duplicate cue ids the first cue's JSON is kept, but each duplicate
                        ' still gets its own combo entry.
                        If Not cueDict.ContainsKey(cueID) Then
                            cueDict(cueID) = cueObj.Clone()
                        End If

                        If Not String.IsNullOrWhiteSpace(cueLabel) Then
                            CuesCombobox.Items.Add($"{cueID} ({cueLabel})")
                        Else
                            CuesCombobox.Items.Add(cueID)
                        End If
                    End If
                Next
            End If

            ' Selecting the first cue raises CuesCombobox_SelectedIndexChanged, which fills the
            ' element list before the values below are read.
            If CuesCombobox.Items.Count > 0 Then
                CuesCombobox.SelectedIndex = 0
            End If

            ' Outside loading, the new project, its first cue and the first element go to
            ' MainForm. During loading, MainForm keeps its stored choice so H2Ratvetel can restore
            ' it.
            If loading = False Then
                MainForm.H2RprojektID = ComboBoxH2Rprojects.SelectedItem.ToString().Split(" "c)(0)

                If CuesCombobox.SelectedItem IsNot Nothing Then
                    MainForm.H2Rgrafika = CuesCombobox.SelectedItem.ToString().Split(" "c)(0)
                End If

                If ElementsCombobox.SelectedItem IsNot Nothing Then
                    MainForm.H2Rgrafika_tartalomtipus = ElementsCombobox.SelectedItem.ToString()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' The element list is cleared before the null check, so an empty cue list also leaves no
    ''' elements.
    ''' </summary>
    Private Sub CuesCombobox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CuesCombobox.SelectedIndexChanged
        ElementsCombobox.Items.Clear()

        If CuesCombobox.SelectedItem Is Nothing Then Return

        Dim selectedText As String = CuesCombobox.SelectedItem.ToString()
        Dim cueID As String = selectedText.Split(" "c)(0)

        If cueDict.ContainsKey(cueID) Then
            Dim cueData As JsonElement = cueDict(cueID)

            For Each prop In cueData.EnumerateObject()

                ' Lists cue properties whose lower-cased name contains one of four words. For
                ' example, "subtitleText" is listed through "text", while "id" and "type" are not.
                If prop.Name.ToLower.Contains("body") OrElse
                     prop.Name.ToLower.Contains("text") OrElse
                     prop.Name.ToLower.Contains("headline") OrElse
                     prop.Name.ToLower.Contains("message") Then

                    ElementsCombobox.Items.Add(prop.Name)
                End If
            Next

            If ElementsCombobox.Items.Count > 0 Then
                ElementsCombobox.SelectedIndex = 0
            End If

            ' As in the project handler, MainForm is updated only by user changes, not during a
            ' restore.
            If loading = False Then

                If CuesCombobox.SelectedItem IsNot Nothing Then
                    MainForm.H2Rgrafika = CuesCombobox.SelectedItem.ToString().Split(" "c)(0)
                End If

                If ElementsCombobox.SelectedItem IsNot Nothing Then
                    MainForm.H2Rgrafika_tartalomtipus = ElementsCombobox.SelectedItem.ToString()
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Refills the lists as Load does: with loading set, then H2Ratvetel puts MainForm's project,
    ''' cue and element back.
    ''' </summary>
    Private Async Sub ButtonH2RRefresh_Click(sender As Object, e As EventArgs) Handles ButtonH2RRefresh.Click
        loading = True
        Await LoadH2RProjectsAsync()
        H2Ratvetel()
        loading = False
    End Sub

    ''' <summary>
    ''' Async Sub lets the form appear while projects load. loading stays True across the await, so
    ''' clicks on toggles in that window are not saved.
    ''' </summary>
    Private Async Sub Timer_Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CustomTitleBar.CreateCustomTitleBar(Me, "FENVONEX▶Timer / Settings")
        loading = True
        InitTimerSettings()

        ' The background-refresh box and toggle are read from MainForm's live values, not from
        ' Settings.
        TextBox_background_refresh.Text = MainForm.Hatterfrissites_gyakorisag_adat
        UC_Togglelabel_background_frissites.Checked = MainForm.HatterkepFrissites_aktiv
        InitvMixSettings()

        Await LoadH2RProjectsAsync()

        ' The restore runs only after the awaited load has filled projectDict and the project
        ' combo.
        H2Ratvetel()

        loading = False

        ' The ticker starts only after loading ends. Until a new archive is picked, it scrolls the
        ' saved file name.
        marqueeText = Path.GetFileName(Settings.GtzipPath)
        MarqueeTimer.Interval = 150
        MarqueeTimer.Start()


    End Sub

    ''' <summary>
    ''' Fetches the project list from the local server. The root JSON object is keyed by project id,
    ''' and each value may carry a "name" and a "cues" array. Each project is cloned into
    ''' projectDict, and the combo shows "id (name)", or the bare id when the name is missing or
    ''' blank.
    ''' </summary>
    Private Async Function LoadH2RProjectsAsync() As Task
        Dim url As String = "http://localhost:4001/api/projects"
        Try
            Dim resp = Await SajatHasznosModule.H2R_http_kliens.GetAsync(url)
            Dim jsonText = Await resp.Content.ReadAsStringAsync()

            Dim jsonDoc = JsonDocument.Parse(jsonText)
            Dim jsonRoot = jsonDoc.RootElement

            Dim projectNames = New List(Of String)()
            Dim projectListForData = New List(Of String)()
            projectDict.Clear()

            For Each proj In jsonRoot.EnumerateObject()
                Dim projectID As String = proj.Name
                Dim projectData As JsonElement = proj.Value
                Dim projectName As String = ""
                Dim nameEl As JsonElement
                If projectData.TryGetProperty("name", nameEl) Then
                    projectName = nameEl.GetString()
                End If

                projectDict(projectID) = projectData.Clone()

                If Not String.IsNullOrWhiteSpace(projectName) Then
                    projectNames.Add($"{projectID} ({projectName})")
                Else
                    projectNames.Add(projectID)
                End If

                projectListForData.Add(projectID)
            Next

            ' Both branches do the same work. The Invoke branch covers a continuation that resumes
            ' off the UI thread.
            If ComboBoxH2Rprojects.InvokeRequired Then
                ComboBoxH2Rprojects.Invoke(Sub()
                                               ComboBoxH2Rprojects.Items.Clear()
                                               For Each projTxt In projectNames
                                                   ComboBoxH2Rprojects.Items.Add(projTxt)
                                               Next

                                               If ComboBoxH2Rprojects.Items.Count > 0 Then
                                                   ' Selecting the first project raises the project
                                                   ' handler, which fills cues and elements.
                                                   ComboBoxH2Rprojects.SelectedIndex = 0
                                               End If

                                               ' When MainForm has no project yet, the first
                                               ' project, cue and element are stored even though
                                               ' loading is set. This gives the show and hide
                                               ' buttons a project id to use.
                                               If String.IsNullOrWhiteSpace(MainForm.H2RprojektID) AndAlso ComboBoxH2Rprojects.SelectedItem IsNot Nothing Then
                                                   MainForm.H2RprojektID = ComboBoxH2Rprojects.SelectedItem.ToString().Split(" "c)(0)

                                                   If CuesCombobox.SelectedItem IsNot Nothing Then
                                                       MainForm.H2Rgrafika = CuesCombobox.SelectedItem.ToString().Split(" "c)(0)
                                                   End If
                                                   If ElementsCombobox.SelectedItem IsNot Nothing Then
                                                       MainForm.H2Rgrafika_tartalomtipus = ElementsCombobox.SelectedItem.ToString()
                                                   End If
                                               End If
                                           End Sub)
            Else
                ' Same steps as the Invoke branch, run directly on the UI thread.
                ComboBoxH2Rprojects.Items.Clear()
                For Each projTxt In projectNames
                    ComboBoxH2Rprojects.Items.Add(projTxt)
                Next

                If ComboBoxH2Rprojects.Items.Count > 0 Then
                    ComboBoxH2Rprojects.SelectedIndex = 0
                End If

                If String.IsNullOrWhiteSpace(MainForm.H2RprojektID) AndAlso ComboBoxH2Rprojects.SelectedItem IsNot Nothing Then
                    MainForm.H2RprojektID = ComboBoxH2Rprojects.SelectedItem.ToString().Split(" "c)(0)

                    If CuesCombobox.SelectedItem IsNot Nothing Then
                        MainForm.H2Rgrafika = CuesCombobox.SelectedItem.ToString().Split(" "c)(0)
                    End If
                    If ElementsCombobox.SelectedItem IsNot Nothing Then
                        MainForm.H2Rgrafika_tartalomtipus = ElementsCombobox.SelectedItem.ToString()
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Sends a body-less POST to the show route for the selected cue. The project id comes from
    ''' MainForm, which the project handler keeps in step with the combo outside loading. No result
    ''' is reported to the user.
    ''' </summary>
    Private Async Sub ButtonH2RShow_Click(sender As Object, e As EventArgs) Handles ButtonH2RShow.Click
        If CuesCombobox.SelectedItem Is Nothing Then Return
        Dim selectedText As String = CuesCombobox.SelectedItem.ToString()
        Dim cueID As String = selectedText.Split(" "c)(0)
        Dim url As String = $"http://127.0.0.1:4001/api/{MainForm.H2RprojektID}/graphic/{cueID}/show"
        Try
            Using resp = Await SajatHasznosModule.H2R_http_kliens.PostAsync(url, Nothing)
                Dim success = resp.IsSuccessStatusCode
            End Using
        Catch tcEx As TaskCanceledException

        Catch reqEx As HttpRequestException

        Catch genEx As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Same request as the show button, on the hide route.
    ''' </summary>
    Private Async Sub ButtonH2RHide_Click(sender As Object, e As EventArgs) Handles ButtonH2RHide.Click
        If CuesCombobox.SelectedItem Is Nothing Then Return
        Dim selectedText As String = CuesCombobox.SelectedItem.ToString()
        Dim cueID As String = selectedText.Split(" "c)(0)
        Dim url As String = $"http://127.0.0.1:4001/api/{MainForm.H2RprojektID}/graphic/{cueID}/hide"
        Try
            Using resp = Await SajatHasznosModule.H2R_http_kliens.PostAsync(url, Nothing)
                Dim success = resp.IsSuccessStatusCode
            End Using
        Catch tcEx As TaskCanceledException

        Catch reqEx As HttpRequestException

        Catch genEx As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Posts a JSON update for the selected cue. The body is an "update" object with one property
    ''' named by MainForm's chosen element, plus "updatedAt" holding the current Unix time in
    ''' milliseconds.
    ''' </summary>
    Private Async Sub ButtonH2Rszovegkuldes_Click(sender As Object, e As EventArgs) Handles ButtonH2Rszovegkuldes.Click
        If CuesCombobox.SelectedItem Is Nothing Then Return
        Dim selectedText As String = CuesCombobox.SelectedItem.ToString() ' pl. "c5d9e0g0 (FENVONEX - Teams)"
        Dim cueID As String = selectedText.Split(" "c)(0)

        Dim url As String = $"http://localhost:4001/h2r-graphics/{MainForm.H2RprojektID}/updateCue/{cueID}"
        Dim timestamp As Long = DateTimeOffset.UtcNow.ToUnixTimeMilliseconds()
        Dim replaceValue As String = "Video100"
        Dim jsonBody As String = $"{{""update"":{{""{MainForm.H2Rgrafika_tartalomtipus}"":""{replaceValue}""}},""updatedAt"":{timestamp}}}"
        Dim content As New StringContent(jsonBody, System.Text.Encoding.UTF8, "application/json")

        Try
            Using resp = Await SajatHasznosModule.H2R_http_kliens.PostAsync(url, content)
                ' A non-success status is shown with its numeric code and reason phrase. Transport
                ' failures reach the Catch below.
                If Not resp.IsSuccessStatusCode Then
                    MessageBox.Show("Error: " & CInt(resp.StatusCode) & " - " & resp.ReasonPhrase)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
