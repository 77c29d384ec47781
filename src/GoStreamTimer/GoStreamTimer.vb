Imports System.IO
Imports System.Text
Imports System.Net.NetworkInformation
Imports System.Text.Json.Nodes
Imports System.Text.Json
Imports System.Net.Http

Namespace GoStreamTimer
Public Class GoStreamTimer
    ''' <summary>
    ''' Rows of the loaded workbook, one dictionary per data row keyed by the header cell text.
    ''' LoadExcelData rebuilds it from scratch and DisplayCurrentRow reads it.
    ''' </summary>
    Dim data As New List(Of Dictionary(Of String, String))()
    ''' <summary>
    ''' Zero-based position in data. Xlsx_prev and Xlsx_next keep it within 0..data.Count-1, and a
    ''' workbook picked in the file dialog resets it to 0.
    ''' </summary>
    Dim currentIndex As Integer = 0
    ''' <summary>
    ''' Resolved against the application folder, so the default workbook is looked up next to the
    ''' executable; LabelExcelTitle_Click replaces it with the file picked in the dialog.
    ''' </summary>
    Dim excelFilePath As String = "ZentaLix.xlsx"
    Dim fullFilePath As String = Path.Combine(Application.StartupPath, excelFilePath)
    ''' <summary>
    ''' Settings file that CheckAndCreateDefaultJson creates when absent and that
    ''' TimerSettingsManager reads and writes.
    ''' </summary>
    ReadOnly positionFile As String = Path.Combine(Application.StartupPath, "i-lastdata.json")
    Private settings As TimerSettingsManager
    ''' <summary>
    ''' True while a mode is running. Start paths set it; pause, stop and the countdown reaching
    ''' zero clear it. ClockTimer_Tick checks it before mirroring the clock and pushing outputs, and
    ''' BlinkTimer flashes only while it is False.
    ''' </summary>
    Dim StartTimerRun As Boolean = False
    ''' <summary>
    ''' Set by a pause and cleared by stop or by the countdown ending. StartTimer reads it to choose
    ''' between starting from TextBoxTimer and resuming from the value shown in TextboxDisplayTimer.
    ''' </summary>
    Dim TimerPauseStatus As Boolean = False

    ''' <summary>
    ''' One-second wall-clock tick that runs for the whole life of the form, whatever the mode.
    ''' </summary>
    WithEvents ClockTimer As New Timer With {.Interval = 1000}
    Dim kijelzoForm As GoStreamTimer_Display = Nothing
    Dim settingsForm As Timer_Settings

    ''' <summary>
    ''' Keeps this value if Automata_IPcim finds no matching adapter.
    ''' </summary>
    Dim IPcim_auto As String = "127.0.0.1"
    ''' <summary>
    ''' Host plus port 8088, filled by Automata_IPcim. The URLs built in ReadvMixStatus,
    ''' KuldesVmixnek and IPlabel_Click all start from it, and it stays empty until an address is
    ''' found.
    ''' </summary>
    Dim vMixIPandPort As String = ""
    Dim apiUrl As String = ""
    ''' <summary>
    ''' The Load handler wires its Tick to ReadvMixStatus, so while it runs the endpoint is polled
    ''' every 2 seconds.
    ''' </summary>
    Public ReadOnly vMixCheckTimer As New Timer With {.Interval = 2000}
    ''' <summary>
    ''' Written only by ReadvMixStatus; KuldesVmixnek and IPlabel_Click act only while it is True.
    ''' </summary>
    Dim vMixStatus As Boolean = False ' Globális változó a vMix státuszához

    Dim VisszaSzamlaloAPI As String 'a timer jelenlegi értéke string-be alakítva
    ''' <summary>
    ''' Used only in Stopper mode. StartStopper does not reset it, so a resumed stopper continues;
    ''' Stop and switching into Stopper mode while running zero it.
    ''' </summary>
    Dim elapsedTime As TimeSpan = TimeSpan.Zero ' Az aktuálisan eltelt idő, kezdünk 0 értékkel

    Dim tipExcelLabel As New ToolTip()

    Public Property MmssToggle_aktiv As Boolean
    Public Property H2RMmssToggle_aktiv As Boolean
    Public Property VMixEnableToggle_aktiv As Boolean
    Public Property AlignCentre_aktiv As Boolean
    Public Property TimerFlashes_aktiv As Boolean
    ''' <summary>
    ''' Percentage as text. SetTimerInterval turns it into the countdown tick length, and only
    ''' StartTimer applies it; Countdown-to and Stopper force a 1000 ms tick.
    ''' </summary>
    Public Property TimerSpeed_adat As String = "100"
    Public Property H2RprojektID As String = ""
    Public Property H2Rgrafika As String = ""
    Public Property H2Rgrafika_tartalomtipus As String = ""
    Public Property H2REnableToggle_aktiv As Boolean
    Public GtzipPath_adat As String
    ''' <summary>
    ''' Just the file name of GtzipPath. The default "Click to load" passes through Path.GetFileName
    ''' unchanged, and that is the value KuldesVmixnek compares against.
    ''' </summary>
    Public GtzipFajlnev_adat As String
    Public SelectedTextBlock_adat As String
    Public NumberOfRuns_adat As Integer
    Public Property HatterkepFrissites_aktiv As Boolean = False
    ''' <summary>
    ''' Milliseconds StartBackgroundImageUpdaterAsync waits between background refreshes.
    ''' </summary>
    Public Property Hatterfrissites_gyakorisag_adat As Integer = 1000
    Public Property KepernyoTukrozes_aktív As Boolean = True

    ''' <summary>
    ''' Startup order matters here. The settings file must exist before TimerSettingsManager is
    ''' built, and settings must be loaded before the run counter and property copies. The workbook
    ''' is read on a worker thread and IP detection runs after it. The status-poll handler is
    ''' attached only once the address is known, and the update check runs last.
    ''' </summary>
    Private Async Sub GoStreamTimer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CustomTitleBar.CreateCustomTitleBar(Me, "FENVONEX▶Timer")
        ' Must come before the TimerSettingsManager constructor so that a first launch has a file
        ' with default sections to read.
        CheckAndCreateDefaultJson()

        settings = New TimerSettingsManager(positionFile)
        ' Reads the counter, may show the modal support dialog, then increments and saves it
        ' before any other setting is copied.
        EllenorizEsNovelNumberOfRuns()
        MmssToggle_aktiv = settings.MmssToggle
        AlignCentre_aktiv = settings.AlignCentre
        TimerFlashes_aktiv = settings.TimerFlashes
        VMixEnableToggle_aktiv = settings.vMixEnableToggle
        GtzipPath_adat = settings.GtzipPath
        GtzipFajlnev_adat = Path.GetFileName(settings.GtzipPath)
        SelectedTextBlock_adat = settings.SelectedTextBlock

        Me.ActiveControl = LabelFocus 'alapértelmezetten nincs egy szöveges doboz sem kiválasztva, így az utolsó szöveges doboz lesz úgy jelölve, mint aktív

        DisplayInitComboBox()
        ' Only attaches the tick handler; the countdown does not start until a start action.
        InitCountdownTimer() 'belső időzített ellenörző
        ClockTimer.Start()

        AddHandler Me.MouseDown, AddressOf Form_MouseDown
        AddHandler TextboxDisplayTimer.MouseDown, AddressOf Form_MouseDown ' Timer vetítőben is olvasható
        TextboxDisplayTimer.ContextMenuStrip = Nothing ' Kikapcsolja a helyi menüt (Ctrl+C, Ctrl+V stb.)
        TextboxDisplayTimer.ShortcutsEnabled = False ' Letiltja a billentyűkombinációkat (Ctrl+C stb.)

        ' Reading the workbook off the UI thread keeps the form responsive. Control updates inside
        ' go through SzalbiztosVezerloBeallitas, and load errors are shown via Invoke.
        Await Task.Run(Sub() InitExcel())
        Invoke(Sub() DisplayCurrentRow()) 'UI update mindenképp UI threadről kell

        Await Task.Run(Sub() Automata_IPcim())
        ' Attached after Automata_IPcim has finished, so each poll builds its URL from the
        ' detected address.
        AddHandler vMixCheckTimer.Tick, AddressOf ReadvMixStatus

        Await Task.Run(Sub() CheckForUpdateAsync())
    End Sub

    ''' <summary>
    ''' Compares the running executable's file version with the one from GetLatestVersionAsync. When
    ''' the server reports a newer version, it copies the download address to the clipboard and
    ''' shows UpdateForm modally. It is started from a worker thread in the Load handler, hence the
    ''' InvokeRequired branches, since clipboard and dialogs need the UI thread. Any failure,
    ''' including a FileVersion that Version cannot parse, is swallowed.
    ''' </summary>
    Private Async Sub CheckForUpdateAsync()
        Try
            Dim appPath As String = Process.GetCurrentProcess().MainModule.FileName
            Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(appPath)
            Dim installedVersion As New Version(versionInfo.FileVersion)

            Dim latestVersion As Version = Await GoStreamTimer.GetLatestVersionAsync()

            If latestVersion IsNot Nothing AndAlso latestVersion > installedVersion Then
                Dim updateUrl As String = "https://updates.example/timer/"
                Dim info As String = $"New version is available.{vbCrLf}{vbCrLf}" &
                             $"Latest version: {latestVersion}{vbCrLf}" &
                             $"Installed version: {installedVersion}{vbCrLf}"

                If Me.InvokeRequired Then
                    Me.Invoke(Sub() Clipboard.SetText(updateUrl))
                Else
                    Clipboard.SetText(updateUrl)
                End If

                If Me.InvokeRequired Then
                    Me.Invoke(Sub()
                                  Dim invokedUpdateForm As New UpdateForm(info, updateUrl)
                                  invokedUpdateForm.ShowDialog()
                              End Sub)
                Else
                    Dim updateForm As New UpdateForm(info, updateUrl)
                    updateForm.ShowDialog()
                End If
            End If
        Catch ex As Exception
            ' Hibakezelés
        End Try
    End Sub

    ''' <summary>
    ''' Fetches a JSON document and reads its "verzio" string as a Version. It returns Nothing when
    ''' the request fails, the property is missing or empty, or the string is not a valid version,
    ''' because every exception lands in the empty Catch.
    ''' </summary>
    Private Shared Async Function GetLatestVersionAsync() As Task(Of Version)
        Try
            Dim softwareName = "FENVONEX-Timer"
            ' The application name is URL-escaped into the query string.
            Dim apiUrl As String = $"https://updates.example/download/log/softwarestart-log.php?key=YOUR_API_KEY&app={Uri.EscapeDataString(softwareName)}"

            ' This HttpClient exists only for this one request.
            Using client As New HttpClient()
                Dim jsonText As String = Await client.GetStringAsync(apiUrl)
                Dim data As JsonElement = JsonDocument.Parse(jsonText).RootElement
                Dim versionElement As JsonElement

                If data.TryGetProperty("verzio", versionElement) Then
                    Dim versionString = versionElement.GetString()

                    If Not String.IsNullOrEmpty(versionString) Then
                        Return New Version(versionString)
                    End If
                End If
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the stored run count and, when it is a multiple of 31, shows the support dialog with
    ''' the link already on the clipboard; it then stores the count plus one. With the default file
    ''' value 1, the first launch saves 2. The dialog appears on the launches where the stored value
    ''' is 31, 62, 93 and so on.
    ''' </summary>
    Private Sub EllenorizEsNovelNumberOfRuns()
        NumberOfRuns_adat = settings.NumberOfRuns

        ' The dialog is modal, so startup stops here until it is closed.
        If NumberOfRuns_adat Mod 31 = 0 Then

            Dim siteUrl = "https://donate.example/timer"
            Dim info = "If you are happy with the software, please support" & vbCrLf & "the development with the price of a cake." & vbCrLf & vbCrLf & "Click on the link to donation."
            Clipboard.SetText(siteUrl)
            Dim updateForm As New UpdateForm(info, siteUrl)
            updateForm.ShowDialog()


            ' A NumBerOfRuns maximuma:
            If NumberOfRuns_adat = 2000000000 Then
                NumberOfRuns_adat = 0
            End If
        End If

        ' The stored value is one more than the value read, or 1 after the reset. Save persists it
        ' at once, so the run is counted even if later startup steps fail.
        settings.NumberOfRuns = NumberOfRuns_adat + 1
        settings.Save()
    End Sub

    ''' <summary>
    ''' Picks the first operational adapter that is not loopback, tunnel or PPP and whose
    ''' description lacks the filtered words, then takes that adapter's first IPv4 unicast address.
    ''' The address goes into IPcim_auto and, with ":8088", into vMixIPandPort, and IPlabel shows
    ''' it. This runs on a worker thread, so the label is set through SzalbiztosVezerloBeallitas. If
    ''' nothing matches, the fields keep their initial values.
    ''' </summary>
    Private Sub Automata_IPcim()
        Dim nics = NetworkInterface.GetAllNetworkInterfaces()

        For Each nic In nics
            If nic.OperationalStatus = OperationalStatus.Up Then
                ' Kihagyjuk a tunnel, loopback, PPP, virtuális, VPN és Hyper-V adaptereket
                If nic.NetworkInterfaceType = NetworkInterfaceType.Loopback OrElse
                       nic.NetworkInterfaceType = NetworkInterfaceType.Tunnel OrElse
                       nic.NetworkInterfaceType = NetworkInterfaceType.Ppp OrElse
                       nic.Description.ToLower().Contains("virtual") OrElse
                       nic.Description.ToLower().Contains("vpn") OrElse
                       nic.Description.ToLower().Contains("hyper-v") Then
                    Continue For
                End If

                For Each ip In nic.GetIPProperties().UnicastAddresses
                    ' InterNetwork means IPv4, so IPv6 addresses on the same adapter are passed
                    ' over.
                    If ip.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                        IPcim_auto = ip.Address.ToString()
                        vMixIPandPort = $"{IPcim_auto}:8088" ' Most tartalmazza a portszámot is.
                        SzalbiztosVezerloBeallitas(IPlabel, Sub(c) c.Text = IPcim_auto)
                        Exit Sub ' Megtaláltuk az első IP-t, kilépünk
                    End If
                Next
            End If
        Next
    End Sub


    Private Sub IPlabel_Click(sender As Object, e As EventArgs) Handles IPlabel.Click
        Dim webUrl As String = $"http://{vMixIPandPort}"
        If vMixStatus Then
            'vMix online
            Dim textToCopy As String
            If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                textToCopy = $"{webUrl}/api"
            Else
                textToCopy = webUrl
            End If
            Clipboard.SetText(textToCopy)

            'Alt+kattintásra megnyitja a textToCopy címet
            If (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
                Try
                    ' UseShellExecute makes the http address open in the default handler rather
                    ' than being run as a program; launch failures are ignored.
                    Dim psi As New ProcessStartInfo With {
                    .FileName = textToCopy,
                    .UseShellExecute = True
                }
                    Process.Start(psi)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a default settings file only when none exists, so an existing file is left untouched.
    ''' The file has three sections: Timer holds font, size, colour, image and position; the "vMix"
    ''' section holds the "Click to load" placeholder that KuldesVmixnek treats as no input chosen;
    ''' General holds NumberOfRuns = 1. A write error shows a message box and startup continues.
    ''' </summary>
    Private Sub CheckAndCreateDefaultJson()
        Dim positionFile = Path.Combine(Application.StartupPath, "i-lastdata.json")

        If Not File.Exists(positionFile) Then
            Try
                Dim jsonObject As New JsonObject()

                ' Timer szekció
                Dim timerSection As New JsonObject() From {
                    {"FontFamily", "Arial"},
                    {"FontSize", 100},
                    {"ColorArgb", -1},
                    {"SelectedImage", ""},
                    {"XPosition", 660},
                    {"YPosition", 470}
                }

                ' vMix szekció
                Dim vMixSection As New JsonObject() From {
                    {"GtzipPath", "Click to load"}
                }

                ' General szekció
                Dim generalSection As New JsonObject() From {
                    {"NumberOfRuns", 1}
                }

                ' Hozzáadjuk a szekciókat a főobjektumhoz
                jsonObject("Timer") = timerSection
                jsonObject("vMix") = vMixSection
                jsonObject("General") = generalSection

                ' JSON mentése fájlba
                Dim options As New JsonSerializerOptions() With {
                    .WriteIndented = True
                }

                ' WriteIndented keeps the file readable for hand edits.
                File.WriteAllText(positionFile, jsonObject.ToJsonString(options))

            Catch ex As Exception
                MessageBox.Show("Error creating JSON: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs on the Load handler's worker thread; loads the workbook, then shows the row at
    ''' currentIndex, which is 0 at startup.
    ''' </summary>
    Private Sub InitExcel()
        LoadExcelData(fullFilePath)
        DisplayCurrentRow()
    End Sub

    Private Function KijelzoFormAktivEsLathato() As Boolean
        ' Guard used before touching the display form's controls. A closed form is disposed, and a
        ' hidden one gets no timer text or blinking.
        Return kijelzoForm IsNot Nothing AndAlso Not kijelzoForm.IsDisposed AndAlso kijelzoForm.Visible
    End Function

    ''' <summary>
    ''' Asks an existing display form to re-read its timer settings. Unlike
    ''' KijelzoFormAktivEsLathato, it does not require the form to be visible.
    ''' </summary>
    Public Sub FrissitKijelzoFormot()
        If kijelzoForm IsNot Nothing AndAlso Not kijelzoForm.IsDisposed Then
            kijelzoForm.FrissitTimerBeallitasokat()
        End If
    End Sub

    ''' <summary>
    ''' Each second writes the wall clock into TextBoxExactTime. In Time mode, while running, that
    ''' text is mirrored to the main display box and the display form. Separately from
    ''' countdownTimer, it pushes the shown value to both outputs once a second while running, so
    ''' Time mode, which never starts countdownTimer, still feeds them.
    ''' </summary>
    Private Sub ClockTimer_Tick(sender As Object, e As EventArgs) Handles ClockTimer.Tick
        SzalbiztosVezerloBeallitas(TextBoxExactTime, Sub(c) c.Text = DateTime.Now.ToString("HH:mm:ss"))

        If RadioButtonTime.Checked AndAlso StartTimerRun Then
            ' Reads TextBoxExactTime right after it was set, so both displays show the same
            ' second.
            SzalbiztosVezerloBeallitas(TextboxDisplayTimer, Sub(c) c.Text = TextBoxExactTime.Text)
            If KijelzoFormAktivEsLathato() Then
                SzalbiztosVezerloBeallitas(kijelzoForm.LabelTimer, Sub(c) c.Text = TextBoxExactTime.Text)
            End If

        End If

        If StartTimerRun AndAlso VMixEnableToggle_aktiv AndAlso SelectedTextBlock_adat IsNot Nothing Then
            KuldesVmixnek()
        End If

        If StartTimerRun AndAlso H2REnableToggle_aktiv Then
            H2R_frissit()
        End If

    End Sub

    ''' <summary>
    ''' Adds one entry per connected screen, numbered from 1 in Screen.AllScreens order; this
    ''' matches the overlay numbers from Kepernyo_ellenorzes_Click. With two or more screens it
    ''' preselects the second, so the display form opens on another screen by default.
    ''' </summary>
    Private Sub DisplayInitComboBox()
        Dim numberOfScreens = Screen.AllScreens.Length

        kepernyo_valaszto_combo.Items.Clear()

        For i = 0 To numberOfScreens - 1
            kepernyo_valaszto_combo.Items.Add("Display: " & (i + 1).ToString())
        Next

        If kepernyo_valaszto_combo.Items.Count = 1 Then
            kepernyo_valaszto_combo.SelectedIndex = 0 'ha nincs külső kijelző csatlakoztatva
        ElseIf kepernyo_valaszto_combo.Items.Count > 1 Then
            kepernyo_valaszto_combo.SelectedIndex = 1 'ha van külső kijelző csatlakoztatva
        End If
    End Sub

    ''' <summary>
    ''' Toggles the full-screen display form. Opening creates it on the screen picked in the combo,
    ''' gives it the shared settings and this form, and covers that screen's bounds without a
    ''' border. With several screens the display form stays topmost; with one screen the main form
    ''' is kept on top instead, so the controls stay reachable. Closing clears the reference, so the
    ''' next click builds a fresh form.
    ''' </summary>
    Private Sub Kijelzo_Click(sender As Object, e As EventArgs) Handles Kijelzo_button.Click
        Dim SingleDisplay As Boolean = (kepernyo_valaszto_combo.Items.Count = 1)

        If kijelzoForm Is Nothing OrElse kijelzoForm.IsDisposed Then

            kijelzoForm = New GoStreamTimer_Display()

            ' The same TimerSettingsManager instance is used, so changes from either form go to
            ' one file.
            kijelzoForm.settings = settings
            kijelzoForm.MainForm = Me 'MainForm beállítása

            Dim selectedScreen = Screen.AllScreens(kepernyo_valaszto_combo.SelectedIndex)

            With kijelzoForm
                .FormBorderStyle = FormBorderStyle.None
                .StartPosition = FormStartPosition.Manual
                .Bounds = selectedScreen.Bounds
                .TopMost = Not SingleDisplay 'ha nincs külső kijelző csatlakoztatva
                .Show()
            End With

            Me.TopMost = SingleDisplay
            If SingleDisplay Then
                Me.Show()       ' külsö kijelző kikapcsolásakor a TopMost undroppolt. Gondolom a külsö kijelző kapcsolgatásakor (amikor a Single=false, Form1.topmost = false) Programozottan beállítom Form.topmost-hogy ne "essen ki" kikapcsolódáskor
                Me.Activate()
            End If

            Kijelzo_button.BackColor = Color.Red
            Kijelzo_button.Text = "Display off"
            ' Applies the current settings right after the form is shown.
            FrissitKijelzoFormot()
        Else
            kijelzoForm.Close()
            kijelzoForm = Nothing
            Kijelzo_button.BackColor = Color.Gray
            Kijelzo_button.Text = "Display on"
        End If
    End Sub

    ''' <summary>
    ''' Only clears the flag; the loop in StartBackgroundImageUpdaterAsync notices it after its
    ''' current delay and exits.
    ''' </summary>
    Public Sub StopBackgroundImageUpdater()
        HatterkepFrissites_aktiv = False
    End Sub

    ''' <summary>
    ''' Flashes a numbered, semi-transparent, topmost overlay in the top-left corner of each screen
    ''' for about 2 seconds, so the "Display: n" entries can be matched to physical screens. Each
    ''' overlay has its own timer, captured by the lambda, which closes that overlay and stops
    ''' itself on its first tick.
    ''' </summary>
    Private Sub Kepernyo_ellenorzes_Click(sender As Object, e As EventArgs) Handles kepernyo_ellenorzes.Click
        Dim screens = Screen.AllScreens

        For i = 0 To screens.Length - 1
            Dim idForm As New Form With {
            .TopMost = True,
            .FormBorderStyle = FormBorderStyle.None,
            .StartPosition = FormStartPosition.Manual,
            .Location = New Point(screens(i).Bounds.Left, screens(i).Bounds.Top),
            .Size = New Size(189, 205),
            .BackColor = Color.Black,
            .Opacity = 0.75,
            .ShowInTaskbar = False
        }

            Dim numberLabel As New Label() With {
            .Text = (i + 1).ToString(),
            .Font = New Font("Arial", 120, FontStyle.Bold),
            .BackColor = Color.Red,
            .ForeColor = Color.White,
            .AutoSize = True,
            .Location = New Point(10, 10)
        }

            idForm.Controls.Add(numberLabel)

            idForm.Show()

            Dim timer As New Timer With {
            .Interval = 2000
        }

            AddHandler timer.Tick, Sub(sender2, e2)
                                       idForm.Close()
                                       timer.Stop()
                                   End Sub

            timer.Start()
        Next
    End Sub

    ''' <summary>
    ''' Reads the first worksheet into data. The file is first copied to a "_temp" sibling and the
    ''' copy is read, so ClosedXML does not open the original here. The first used row supplies the
    ''' column names, and each later row up to the last used row becomes one dictionary, with empty
    ''' cells stored as "". Errors are shown through Invoke because this can run on a worker thread.
    ''' </summary>
    Private Sub LoadExcelData(filePath As String)
        ' Cleared before the Try, so a failed load leaves only the rows read before the error.
        data.Clear()

        Try
            Dim directory = Path.GetDirectoryName(filePath)
            Dim fileNameWithoutExt = Path.GetFileNameWithoutExtension(filePath)
            Dim extension = Path.GetExtension(filePath)
            ' Example: ZentaLix.xlsx becomes ZentaLix_temp.xlsx in the same folder.
            Dim tempFilePath = Path.Combine(directory, $"{fileNameWithoutExt}_temp{extension}")

            ' Overwrite is True, so a copy left from an earlier run does not block the load.
            File.Copy(filePath, tempFilePath, True)

            'beolvasási logika
            Using workbook As New ClosedXML.Excel.XLWorkbook(tempFilePath)
                Dim worksheet As ClosedXML.Excel.IXLWorksheet = workbook.Worksheet(1)

                Dim headerRow As ClosedXML.Excel.IXLRow = worksheet.FirstRowUsed()

                For row = headerRow.RowNumber() + 1 To worksheet.LastRowUsed().RowNumber()
                    Dim excelRow = worksheet.Row(row)
                    Dim rowData As New Dictionary(Of String, String)()

                    ' Only header cells with content define columns, so values under an empty
                    ' header cell are not read.
                    For Each cell In headerRow.CellsUsed()
                        Dim colIndex = cell.Address.ColumnNumber
                        Dim cellValue = excelRow.Cell(colIndex)

                        Dim cellContent As String = If(cellValue.IsEmpty(), "", cellValue.Value.ToString())
                        ' The key is the header text. Two headers with the same text make Add
                        ' throw, which ends the load in the Catch.
                        rowData.Add(cell.Value.ToString(), cellContent)
                    Next
                    data.Add(rowData)
                Next
            End Using

            File.Delete(tempFilePath)

        Catch ex As Exception
            Invoke(Sub()
                       MessageBox.Show("An error occurred while loading the Excel file.: " & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                   End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the row at currentIndex. "Title" goes to LabelExcelTitle, and "Timer" seeds both
    ''' TextBoxTimer and TextBoxCountdownTo, so either mode can start from the sheet's value.
    ''' Missing columns are skipped, and an index outside data, such as after loading an empty
    ''' sheet, changes nothing.
    ''' </summary>
    Private Sub DisplayCurrentRow()
        If currentIndex >= 0 AndAlso currentIndex < data.Count Then
            Dim currentRow = data(currentIndex)
            If currentRow.ContainsKey("Title") Then SzalbiztosVezerloBeallitas(LabelExcelTitle, Sub(c) c.Text = currentRow("Title"))
            If currentRow.ContainsKey("Timer") Then
                SzalbiztosVezerloBeallitas(TextBoxTimer, Sub(c) c.Text = currentRow("Timer"))
                SzalbiztosVezerloBeallitas(TextBoxCountdownTo, Sub(c) c.Text = currentRow("Timer"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+click reloads the current path, keeps the row position and confirms with a short
    ''' tooltip. A plain click opens a file dialog; on OK the chosen file becomes fullFilePath, is
    ''' loaded, and the position returns to the first row.
    ''' </summary>
    Private Sub LabelExcelTitle_Click(sender As Object, e As EventArgs) Handles LabelExcelTitle.Click

        If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            LoadExcelData(fullFilePath)
            DisplayCurrentRow()
            Dim reloadTip As New ToolTip()
            reloadTip.Show("    ✅ Excel file reloaded    ", LabelExcelTitle, 40, 15, 1500) ' 1,5 másodperc után eltűnik
        Else
            Using openFileDialog As New OpenFileDialog
                openFileDialog.Filter = "Excel fájlok (*.xlsx)|*.xlsx"
                openFileDialog.Title = "Válassz egy Excel fájlt"

                If openFileDialog.ShowDialog() = DialogResult.OK Then
                    fullFilePath = openFileDialog.FileName
                    LoadExcelData(fullFilePath)
                    DisplayCurrentRow()
                    currentIndex = 0
                    DisplayCurrentRow()
                End If
            End Using
        End If
    End Sub


    Private Sub LabelExcelTitle_MouseHover(sender As Object, e As EventArgs) Handles LabelExcelTitle.MouseHover
        tipExcelLabel.Show("Click: new Excel | Ctrl+Click: Reload | Wheel: Change data", LabelExcelTitle, -30, -20, 3000)
    End Sub

    ''' <summary>
    ''' Drives the Timer, Countdown-to and Stopper modes; each start path sets its interval, and
    ''' Time mode never starts it.
    ''' </summary>
    Private countdownTimer As New Timer()
    ''' <summary>
    ''' Time left in Timer and Countdown-to modes. Each tick subtracts one second whatever the
    ''' interval, so a shorter interval makes it run faster.
    ''' </summary>
    Private remainingTime As TimeSpan

    Private Sub InitCountdownTimer()
        countdownTimer.Interval = 1000
        AddHandler countdownTimer.Tick, AddressOf CountdownTimer_Tick
    End Sub

    ''' <summary>
    ''' Sets the run flag first, then dispatches on the selected mode. Time mode needs no countdown,
    ''' since the flag alone lets ClockTimer_Tick mirror the clock, so only the buttons change.
    ''' </summary>
    Private Sub ButtonStartTimer_Click(sender As Object, e As EventArgs) Handles ButtonStartTimer.Click
        StartTimerRun = True

        If RadioButtonTimer.Checked Then
            StartTimer()
        ElseIf RadioButtonCountdownTo.Checked Then
            StartTimerFromDailyTime()
        ElseIf RadioButtonTime.Checked Then
            'bekapcsolja a kijelzőt
            ButtonStartTimer.Enabled = False
            ButtonPauseTimer.Enabled = True
        ElseIf RadioButtonStopper.Checked Then
            StartStopper()
        End If
    End Sub

    ''' <summary>
    ''' A fresh start parses the set duration in TextBoxTimer. After a pause it parses the value
    ''' shown in TextboxDisplayTimer, so the countdown resumes where it stopped. Text that will not
    ''' parse shows a warning and leaves countdownTimer stopped.
    ''' </summary>
    Private Sub StartTimer()
        If TimerPauseStatus = False Then
            If TimeSpan.TryParse(TextBoxTimer.Text, remainingTime) Then
                SetTimerInterval()
                countdownTimer.Start()
                ButtonStartTimer.Enabled = False
                ButtonPauseTimer.Enabled = True
                ButtonStopTimer.Enabled = True
            Else
                MessageBox.Show("The specified time format is invalid. Use: 00:00:00", "Incorrect format", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            If TimeSpan.TryParse(TextboxDisplayTimer.Text, remainingTime) Then
                SetTimerInterval()
                countdownTimer.Start()
                ButtonStartTimer.Enabled = False
                ButtonPauseTimer.Enabled = True
                ButtonStopTimer.Enabled = True
            Else
                MessageBox.Show("The specified time format is invalid. Use: 00:00:00", "Incorrect format", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns the speed percentage into a tick length, since each tick removes one second. "100"
    ''' gives 1000 ms (real time), "200" gives 500 ms (twice as fast) and "50" gives 2000 ms. Zero
    ''' or negative values are clamped to 1 %, which gives a 100000 ms tick.
    ''' </summary>
    Public Sub SetTimerInterval()
        'étírja vagy összehúzza a visszaszámolásluk idejét a % value szétírásával
        Dim percent As Double = CDbl(TimerSpeed_adat) / 100
        If percent <= 0 Then percent = 0.01 ' értelmes minimum
        countdownTimer.Interval = CInt(1000 / percent)
    End Sub

    ''' <summary>
    ''' Counts down to a time of day. The remaining time is the target minus now, and a target
    ''' already passed today rolls to tomorrow. Example: a target of 08:00:00 at 09:30:00 gives
    ''' −01:30:00, plus one day is 22:30:00. The tick is fixed at 1000 ms, ignoring the speed
    ''' setting.
    ''' </summary>
    Private Sub StartTimerFromDailyTime()
        Dim targetTime As TimeSpan
        If TimeSpan.TryParse(TextBoxCountdownTo.Text, targetTime) Then
            Dim currentTime = DateTime.Now.TimeOfDay
            Dim timeUntilTarget = targetTime - currentTime
            If timeUntilTarget.TotalSeconds < 0 Then
                timeUntilTarget = timeUntilTarget.Add(TimeSpan.FromDays(1))
            End If
            remainingTime = timeUntilTarget
            countdownTimer.Interval = 1000
            countdownTimer.Start()

            ButtonStartTimer.Enabled = False
            ButtonPauseTimer.Enabled = True
            ButtonStopTimer.Enabled = True
        Else
            MessageBox.Show("The 'Countdown to' field contains an incorrect time format. Use: hh:mm:ss.", "Incorrect format", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub


    ''' <summary>
    ''' Stopper counts up in elapsedTime, which is not reset here, so starting again after a pause
    ''' continues the count.
    ''' </summary>
    Private Sub StartStopper()
        remainingTime = TimeSpan.Zero
        countdownTimer.Interval = 1000
        countdownTimer.Start()
        ButtonStartTimer.Enabled = False
        ButtonPauseTimer.Enabled = True
        ButtonStopTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' One tick of the running mode. Stopper adds a second to elapsedTime; the other modes subtract
    ''' a second from remainingTime while it is positive. Once a tick finds zero, the timer stops,
    ''' buttons and flags return to idle, and blinking starts if the display form is up. Both
    ''' displays get the same formatted value. Enabled outputs are pushed on every tick, including
    ''' the one that stops the timer.
    ''' </summary>
    Private Sub CountdownTimer_Tick(sender As Object, e As EventArgs)

        If RadioButtonStopper.Checked Then
            elapsedTime = elapsedTime.Add(TimeSpan.FromSeconds(1))
            SzalbiztosVezerloBeallitas(TextboxDisplayTimer, Sub(c) c.Text = elapsedTime.ToString("hh\:mm\:ss"))
            If KijelzoFormAktivEsLathato() AndAlso kijelzoForm.LabelTimer IsNot Nothing Then
                SzalbiztosVezerloBeallitas(kijelzoForm.LabelTimer, Sub(c) c.Text = elapsedTime.ToString("hh\:mm\:ss"))
            End If
        Else
            If remainingTime.TotalSeconds > 0 Then
                remainingTime = remainingTime.Subtract(TimeSpan.FromSeconds(1))
                ' Covers fractional values: 00:00:00.5 minus one second is −0.5 s, which is
                ' clamped to zero.
                If remainingTime.TotalSeconds < 0 Then
                    remainingTime = TimeSpan.Zero
                End If
                SzalbiztosVezerloBeallitas(TextboxDisplayTimer, Sub(c) c.Text = remainingTime.ToString("hh\:mm\:ss"))
                If KijelzoFormAktivEsLathato() AndAlso kijelzoForm.LabelTimer IsNot Nothing Then
                    SzalbiztosVezerloBeallitas(kijelzoForm.LabelTimer, Sub(c) c.Text = remainingTime.ToString("hh\:mm\:ss"))
                End If

            Else
                ' Reached on the tick after the display showed 00:00:00, so the zero stays visible
                ' for one full interval before the run ends.
                countdownTimer.Stop()

                ButtonStartTimer.Enabled = True
                ButtonPauseTimer.Enabled = False
                ButtonStopTimer.Enabled = False
                StartTimerRun = False
                TimerPauseStatus = False

                ' Blinking starts only if the display form is visible; BlinkTimer_Tick also checks
                ' the flashing setting.
                If KijelzoFormAktivEsLathato() Then
                    BlinkTimer.Start()
                End If

            End If
        End If

        If VMixEnableToggle_aktiv Then
            KuldesVmixnek()
        End If

        If H2REnableToggle_aktiv Then
            H2R_frissit()
        End If

    End Sub

    WithEvents BlinkTimer As New Timer With {.Interval = 800}
    ''' <summary>
    ''' Toggles the label's visibility while the display form is up, flashing is enabled and nothing
    ''' is running. When any of these stops holding, for example after a restart, the timer stops
    ''' itself and forces the label visible, so it is not left hidden.
    ''' </summary>
    Private Sub BlinkTimer_Tick(sender As Object, e As EventArgs) Handles BlinkTimer.Tick
        If KijelzoFormAktivEsLathato() AndAlso TimerFlashes_aktiv AndAlso Not StartTimerRun AndAlso kijelzoForm.LabelTimer IsNot Nothing Then
            kijelzoForm.LabelTimer.Visible = Not kijelzoForm.LabelTimer.Visible
        Else
            BlinkTimer.Stop()
            If kijelzoForm IsNot Nothing AndAlso Not kijelzoForm.IsDisposed AndAlso kijelzoForm.LabelTimer IsNot Nothing Then
                kijelzoForm.LabelTimer.Visible = True  ' visszaállítása látható-ra
            End If
        End If
    End Sub


    ''' <summary>
    ''' The wheel over the main display changes the live value: one second by default, one minute
    ''' with Ctrl, one hour with Shift, and Ctrl takes precedence when both are held. It applies
    ''' only in Stopper and Timer modes. Scrolling down stops at zero: 00:00:40 with Ctrl gives
    ''' 00:00:00. The result is written back to the field the tick reads.
    ''' </summary>
    Private Sub TextboxDisplayTimer_MouseWheel(sender As Object, e As MouseEventArgs) Handles TextboxDisplayTimer.MouseWheel
        Dim currentTime As TimeSpan

        If RadioButtonStopper.Checked Then
            currentTime = elapsedTime
        ElseIf RadioButtonTimer.Checked Then
            currentTime = remainingTime
        Else
            Return
        End If

        Dim increment As TimeSpan = TimeSpan.FromSeconds(1)

        If My.Computer.Keyboard.CtrlKeyDown Then
            increment = TimeSpan.FromMinutes(1)
        ElseIf My.Computer.Keyboard.ShiftKeyDown Then
            increment = TimeSpan.FromHours(1)
        End If

        If e.Delta > 0 Then
            currentTime = currentTime.Add(increment)
        Else
            If currentTime > increment Then
                currentTime = currentTime.Subtract(increment)
            Else
                currentTime = TimeSpan.Zero
            End If
        End If

        TextboxDisplayTimer.Text = currentTime.ToString("hh\:mm\:ss")

        If RadioButtonStopper.Checked Then
            elapsedTime = currentTime
        ElseIf RadioButtonTimer.Checked Then
            remainingTime = currentTime
        End If

        ' Stopping and starting restarts the interval, so the next tick comes a full interval
        ' after the edit.
        If StartTimerRun Then
            PauseTimer()
            countdownTimer.Start()
        End If

        ' Marking the wheel event handled keeps a parent control from also scrolling.
        If TypeOf e Is HandledMouseEventArgs Then DirectCast(e, HandledMouseEventArgs).Handled = True
    End Sub


    ''' <summary>
    ''' The wheel over the set duration uses the same step and zero-floor rules. In Timer mode the
    ''' countdown is paused first and, if a run is active, StartTimer restarts it. Without a pause
    ''' that restart reads TextBoxTimer, so the countdown jumps to the edited duration. Text that
    ''' will not parse only beeps.
    ''' </summary>
    Private Sub TextBoxTimer_MouseWheel(sender As Object, e As MouseEventArgs) Handles TextBoxTimer.MouseWheel
        Dim currentTime As TimeSpan

        If TimeSpan.TryParse(TextBoxTimer.Text, currentTime) Then
            If RadioButtonTimer.Checked Then PauseTimer()

            Dim increment As TimeSpan = TimeSpan.FromSeconds(1)

            If My.Computer.Keyboard.CtrlKeyDown Then
                increment = TimeSpan.FromMinutes(1)
            ElseIf My.Computer.Keyboard.ShiftKeyDown Then
                increment = TimeSpan.FromHours(1)
            End If

            If e.Delta > 0 Then
                currentTime = currentTime.Add(increment)
            Else
                If currentTime > increment Then
                    currentTime = currentTime.Subtract(increment)
                Else
                    currentTime = TimeSpan.Zero
                End If
            End If

            TextBoxTimer.Text = currentTime.ToString("hh\:mm\:ss")

            If RadioButtonTimer.Checked AndAlso StartTimerRun Then
                StartTimer()
            End If
        Else
            System.Media.SystemSounds.Beep.Play()
        End If

        If TypeOf e Is HandledMouseEventArgs Then DirectCast(e, HandledMouseEventArgs).Handled = True
    End Sub

    ''' <summary>
    ''' The wheel over the target time of day uses the same step and floor rules. A running
    ''' Countdown-to is then recomputed by StartTimerFromDailyTime from the new target and the
    ''' current clock.
    ''' </summary>
    Private Sub TextBoxCountdownTo_MouseWheel(sender As Object, e As MouseEventArgs) Handles TextBoxCountdownTo.MouseWheel

        If RadioButtonCountdownTo.Checked Then PauseTimer()

        Dim currentTime As TimeSpan

        If TimeSpan.TryParse(TextBoxCountdownTo.Text, currentTime) Then

            Dim increment As TimeSpan = TimeSpan.FromSeconds(1)

            If My.Computer.Keyboard.CtrlKeyDown Then
                increment = TimeSpan.FromMinutes(1)
            ElseIf My.Computer.Keyboard.ShiftKeyDown Then
                increment = TimeSpan.FromHours(1)
            End If

            If e.Delta > 0 Then
                currentTime = currentTime.Add(increment)
            Else
                If currentTime > increment Then
                    currentTime = currentTime.Subtract(increment)
                Else
                    currentTime = TimeSpan.Zero
                End If
            End If

            TextBoxCountdownTo.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            System.Media.SystemSounds.Beep.Play()
        End If

        If TypeOf e Is HandledMouseEventArgs Then DirectCast(e, HandledMouseEventArgs).Handled = True

        If RadioButtonCountdownTo.Checked AndAlso StartTimerRun Then
            StartTimerFromDailyTime()
        End If
    End Sub

    ''' <summary>
    ''' Scrolling down moves to the next workbook row and up to the previous one; it clicks the
    ''' navigation buttons so their bounds checks apply.
    ''' </summary>
    Private Sub LabelExcelTitle_MouseWheel(sender As Object, e As MouseEventArgs) Handles LabelExcelTitle.MouseWheel
        If e.Delta < 0 Then
            xlsx_next.PerformClick()
        ElseIf e.Delta > 0 Then
            xlsx_prev.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' The six Timer-mode nudge buttons share one pattern. Each pauses when Timer mode is selected,
    ''' parses TextBoxTimer, adds or removes an hour, minute or second, writes it back, and restarts
    ''' through StartTimer if running, so the countdown takes up the new duration.
    ''' </summary>
    Private Sub ButtonHHInc_Click(sender As Object, e As EventArgs) Handles ButtonHHInc.Click

        If RadioButtonTimer.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxTimer.Text, currentTime) Then
            currentTime = currentTime.Add(TimeSpan.FromHours(1))
            TextBoxTimer.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in Timer.")
        End If

        If RadioButtonTimer.Checked AndAlso StartTimerRun Then
            StartTimer()
        End If
    End Sub

    ''' <summary>
    ''' Decrements stop at zero: 00:40:00 minus an hour becomes 00:00:00.
    ''' </summary>
    Private Sub ButtonHHDec_Click(sender As Object, e As EventArgs) Handles ButtonHHDec.Click

        If RadioButtonTimer.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxTimer.Text, currentTime) Then
            If currentTime >= TimeSpan.FromHours(1) Then
                currentTime = currentTime.Subtract(TimeSpan.FromHours(1))
            Else
                currentTime = TimeSpan.Zero
            End If
            TextBoxTimer.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonTimer.Checked AndAlso StartTimerRun Then
            StartTimer()
        End If
    End Sub

    Private Sub ButtonMMInc_Click(sender As Object, e As EventArgs) Handles ButtonMMInc.Click

        If RadioButtonTimer.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxTimer.Text, currentTime) Then
            currentTime = currentTime.Add(TimeSpan.FromMinutes(1))
            TextBoxTimer.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonTimer.Checked AndAlso StartTimerRun Then
            StartTimer()
        End If
    End Sub

    Private Sub ButtonMMDec_Click(sender As Object, e As EventArgs) Handles ButtonMMDec.Click

        If RadioButtonTimer.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxTimer.Text, currentTime) Then
            If currentTime >= TimeSpan.FromMinutes(1) Then
                currentTime = currentTime.Subtract(TimeSpan.FromMinutes(1))
            Else
                currentTime = TimeSpan.Zero
            End If
            TextBoxTimer.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonTimer.Checked AndAlso StartTimerRun Then
            StartTimer()
        End If

    End Sub

    Private Sub ButtonSSInc_Click(sender As Object, e As EventArgs) Handles ButtonSSInc.Click

        If RadioButtonTimer.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxTimer.Text, currentTime) Then
            currentTime = currentTime.Add(TimeSpan.FromSeconds(1))
            TextBoxTimer.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonTimer.Checked AndAlso StartTimerRun Then
            StartTimer()
        End If
    End Sub

    Private Sub ButtonSSDec_Click(sender As Object, e As EventArgs) Handles ButtonSSDec.Click

        If RadioButtonTimer.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxTimer.Text, currentTime) Then
            If currentTime >= TimeSpan.FromSeconds(1) Then
                currentTime = currentTime.Subtract(TimeSpan.FromSeconds(1))
            Else
                currentTime = TimeSpan.Zero
            End If
            TextBoxTimer.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonTimer.Checked AndAlso StartTimerRun Then
            StartTimer()
        End If
    End Sub

    ''' <summary>
    ''' The Countdown-to nudge buttons edit TextBoxCountdownTo instead. While running,
    ''' StartTimerFromDailyTime recomputes the remaining time from the new target.
    ''' </summary>
    Private Sub ButtonHHInc2_Click(sender As Object, e As EventArgs) Handles ButtonHHInc2.Click

        If RadioButtonCountdownTo.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxCountdownTo.Text, currentTime) Then
            currentTime = currentTime.Add(TimeSpan.FromHours(1))
            TextBoxCountdownTo.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonCountdownTo.Checked AndAlso StartTimerRun Then
            StartTimerFromDailyTime()
        End If
    End Sub

    ''' <summary>
    ''' Same zero floor as the Timer buttons: a target of 00:20:00 minus an hour becomes 00:00:00.
    ''' </summary>
    Private Sub ButtonHHDec2_Click(sender As Object, e As EventArgs) Handles ButtonHHDec2.Click

        If RadioButtonCountdownTo.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxCountdownTo.Text, currentTime) Then
            If currentTime >= TimeSpan.FromHours(1) Then
                currentTime = currentTime.Subtract(TimeSpan.FromHours(1))
            Else
                currentTime = TimeSpan.Zero
            End If
            TextBoxCountdownTo.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonCountdownTo.Checked AndAlso StartTimerRun Then
            StartTimerFromDailyTime()
        End If
    End Sub

    Private Sub ButtonMMInc2_Click(sender As Object, e As EventArgs) Handles ButtonMMInc2.Click

        If RadioButtonCountdownTo.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxCountdownTo.Text, currentTime) Then
            currentTime = currentTime.Add(TimeSpan.FromMinutes(1))
            TextBoxCountdownTo.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonCountdownTo.Checked AndAlso StartTimerRun Then
            StartTimerFromDailyTime()
        End If
    End Sub


    Private Sub ButtonMMDec2_Click(sender As Object, e As EventArgs) Handles ButtonMMDec2.Click

        If RadioButtonCountdownTo.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxCountdownTo.Text, currentTime) Then
            If currentTime >= TimeSpan.FromMinutes(1) Then
                currentTime = currentTime.Subtract(TimeSpan.FromMinutes(1))
            Else
                currentTime = TimeSpan.Zero
            End If
            TextBoxCountdownTo.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonCountdownTo.Checked AndAlso StartTimerRun Then
            StartTimerFromDailyTime()
        End If
    End Sub

    Private Sub ButtonSSInc2_Click(sender As Object, e As EventArgs) Handles ButtonSSInc2.Click

        If RadioButtonCountdownTo.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxCountdownTo.Text, currentTime) Then
            currentTime = currentTime.Add(TimeSpan.FromSeconds(1))
            TextBoxCountdownTo.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonCountdownTo.Checked AndAlso StartTimerRun Then
            StartTimerFromDailyTime()
        End If
    End Sub

    Private Sub ButtonSSDec2_Click(sender As Object, e As EventArgs) Handles ButtonSSDec2.Click

        If RadioButtonCountdownTo.Checked Then PauseTimer()

        Dim currentTime As TimeSpan
        If TimeSpan.TryParse(TextBoxCountdownTo.Text, currentTime) Then
            If currentTime >= TimeSpan.FromSeconds(1) Then
                currentTime = currentTime.Subtract(TimeSpan.FromSeconds(1))
            Else
                currentTime = TimeSpan.Zero
            End If
            TextBoxCountdownTo.Text = currentTime.ToString("hh\:mm\:ss")
        Else
            MessageBox.Show("Incorrect time format in TextBox.")
        End If

        If RadioButtonCountdownTo.Checked AndAlso StartTimerRun Then
            StartTimerFromDailyTime()
        End If
    End Sub

    Private Sub Xlsx_prev_Click(sender As Object, e As EventArgs) Handles xlsx_prev.Click
        ' Does nothing at the first row, so the index cannot go negative.
        If currentIndex > 0 Then
            currentIndex -= 1
            DisplayCurrentRow()
        End If
    End Sub

    Private Sub Xlsx_next_Click(sender As Object, e As EventArgs) Handles xlsx_next.Click
        ' Does nothing at the last row; with an empty data list, Count - 1 is −1 and nothing
        ' happens either.
        If currentIndex < data.Count - 1 Then
            currentIndex += 1
            DisplayCurrentRow()
        End If
    End Sub

    ''' <summary>
    ''' Full stop: halts the countdown and clears both flags, so the next start is fresh rather than
    ''' a resume. In Timer mode the display returns to the set duration, and in Stopper mode the
    ''' count is zeroed. Countdown-to and Time modes keep the last shown text.
    ''' </summary>
    Private Sub ButtonStopTimer_Click(sender As Object, e As EventArgs) Handles ButtonStopTimer.Click
        PauseTimer()
        StartTimerRun = False
        TimerPauseStatus = False
        ButtonStopTimer.Enabled = False
        ButtonPauseTimer.Enabled = False
        ButtonStartTimer.Enabled = True

        If RadioButtonTimer.Checked Then
            TextboxDisplayTimer.Text = TextBoxTimer.Text

        ElseIf RadioButtonStopper.Checked Then
            elapsedTime = TimeSpan.Zero
            TextboxDisplayTimer.Text = "00:00:00"
        End If
    End Sub

    ''' <summary>
    ''' Leaves remainingTime and elapsedTime as they are and sets TimerPauseStatus, so StartTimer
    ''' resumes from the shown value. Stop stays enabled so the run can still be ended.
    ''' </summary>
    Private Sub ButtonPauseTimer_Click(sender As Object, e As EventArgs) Handles ButtonPauseTimer.Click
        TimerPauseStatus = True
        PauseTimer()
        StartTimerRun = False
        ButtonStartTimer.Enabled = True
        ButtonPauseTimer.Enabled = False
    End Sub
    ''' <summary>
    ''' Stops only the countdown and leaves flags and buttons to the callers, so edit handlers can
    ''' pause and restart without changing the run state.
    ''' </summary>
    Private Sub PauseTimer()
        countdownTimer.Stop()
    End Sub

    'TIME MODÓ

    Private Sub CheckLabelCenter_CheckedChanged(sender As Object, e As EventArgs)
        FrissitKijelzoFormot()
    End Sub
    '---------------------------------

    'TIMER MODÓ
    Private Sub RadioButtonTimer_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonTimer.CheckedChanged
        ' CheckedChanged fires for the radio being cleared as well as the one being selected, so
        ' each mode handler stops the countdown first. While running, Timer mode restarts through
        ' StartTimer.
        PauseTimer()

        If StartTimerRun Then
            TextboxDisplayTimer.Text = TextBoxTimer.Text

            StartTimer()
        End If
    End Sub

    'STOPPER MODE
    Private Sub RadioButtonStopper_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonStopper.CheckedChanged
        PauseTimer()

        If StartTimerRun Then
            ' Switching into Stopper while running restarts the count from zero.
            TextboxDisplayTimer.Text = "00:00:00"
            elapsedTime = TimeSpan.Zero
            StartStopper()
        End If
    End Sub

    'COUNTDOWN TO MODE
    Private Sub RadioButtonCountdownTo_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonCountdownTo.CheckedChanged
        PauseTimer()

        If StartTimerRun Then

            ' Recomputes the remaining time from the target field and the current clock.
            StartTimerFromDailyTime()
        End If
    End Sub

    'EXACT TIME MODE
    Private Sub RadioButtonTime_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonTime.CheckedChanged
        ' Time mode needs no countdown; ClockTimer_Tick drives the display as long as
        ' StartTimerRun stays set.
        PauseTimer()

        If StartTimerRun Then
            ButtonStartTimer.Enabled = False
            ButtonPauseTimer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps a single settings window and creates a new one only after the old one was closed. The
    ''' window shares the same settings manager and gets this form as MainForm. With one screen it
    ''' is topmost. Show, restoring from minimized and BringToFront bring it forward whatever state
    ''' it was left in.
    ''' </summary>
    Private Sub ButtonSettings_Click(sender As Object, e As EventArgs) Handles ButtonSettings.Click
        If settingsForm Is Nothing OrElse settingsForm.IsDisposed Then
            settingsForm = New Timer_Settings()
            settingsForm.Settings = settings
            settingsForm.MainForm = Me
        End If

        If kepernyo_valaszto_combo.Items.Count = 1 Then
            settingsForm.TopMost = True
        Else
            settingsForm.TopMost = False
        End If

        settingsForm.Show()
        If settingsForm.WindowState = FormWindowState.Minimized Then

            settingsForm.WindowState = FormWindowState.Normal
        End If
        settingsForm.BringToFront()

    End Sub


    Private Sub Billentyulenyomas(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Me.ActiveControl = LabelFocus 'ki kell vennem az aktív szövegdoboz kiemelését
        ' Space toggles between pause and start. Pausing repeats the Pause button's steps, and
        ' starting repeats the Start button's mode dispatch.
        If e.KeyCode = Keys.Space Then
            If StartTimerRun Then
                TimerPauseStatus = True
                PauseTimer()
                StartTimerRun = False
                ButtonStartTimer.Enabled = True
                ButtonPauseTimer.Enabled = False
            ElseIf Not StartTimerRun Then
                StartTimerRun = True

                If RadioButtonTimer.Checked Then
                    StartTimer()
                ElseIf RadioButtonCountdownTo.Checked Then
                    StartTimerFromDailyTime()
                ElseIf RadioButtonTime.Checked Then
                    'bekapcsolja a kijelzőt
                    ButtonStartTimer.Enabled = False
                    ButtonPauseTimer.Enabled = True
                ElseIf RadioButtonStopper.Checked Then
                    StartStopper()
                End If

            End If
        End If
    End Sub

    Private Sub Form_MouseDown(sender As Object, e As MouseEventArgs)
        ' A right-click on the form or the main display box works as a start/pause toggle by
        ' calling the button handlers directly.
        If e.Button = MouseButtons.Right Then
            If StartTimerRun = False Then
                ButtonStartTimer_Click(ButtonStartTimer, EventArgs.Empty)
            ElseIf StartTimerRun = True Then
                ButtonPauseTimer_Click(ButtonPauseTimer, EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stops all timers first, so no tick touches controls or clients during teardown. It then ends
    ''' the image loop, closes child forms and disposes the HTTP clients. The sending toggle is
    ''' saved as off, so the next launch starts without sending.
    ''' </summary>
    Private Sub GoStreamTimer_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ClockTimer.Stop()
        countdownTimer.Stop()
        BlinkTimer.Stop()

        vMixCheckTimer.Stop()
        StopBackgroundImageUpdater()

        If kijelzoForm IsNot Nothing AndAlso Not kijelzoForm.IsDisposed Then
            kijelzoForm.Close()
            kijelzoForm = Nothing
        End If

        If settingsForm IsNot Nothing AndAlso Not settingsForm.IsDisposed Then
            settingsForm.Close()
            settingsForm = Nothing
        End If

        vmix_http_kliens.Dispose()
        H2R_http_kliens.Dispose()

        settings.vMixEnableToggle = False
        settings.Save()

    End Sub

    ''' <summary>
    ''' Polls the API address on each vMixCheckTimer tick. A success status marks the endpoint
    ''' online with a green, empty box. An error status, a timeout, a network error or any other
    ''' exception marks it offline with a red "x". A Timer raises Tick on the UI thread and the
    ''' await resumes there, so the text box is set directly.
    ''' </summary>
    Private Async Sub ReadvMixStatus(sender As Object, e As EventArgs)

        ' Rebuilt on each poll, so the current value of vMixIPandPort is used.
        apiUrl = $"http://{vMixIPandPort}/api"

        Try
            Using response As HttpResponseMessage = Await vmix_http_kliens.GetAsync(apiUrl)

                If response.IsSuccessStatusCode Then
                    vMixStatus = True
                    TextBoxvMix.Text = ""
                    TextBoxvMix.BackColor = Color.Green
                Else
                    vMixStatus = False
                    TextBoxvMix.Text = "x"
                    TextBoxvMix.BackColor = Color.Red
                End If
            End Using
        Catch ex As TaskCanceledException
            vMixStatus = False
            TextBoxvMix.Text = "x"
            TextBoxvMix.BackColor = Color.Red
        Catch ex As HttpRequestException
            ' Hálózati hiba, pl. nincs internet, nem érhető el a szerver stb.
            vMixStatus = False
            TextBoxvMix.Text = "x"
            TextBoxvMix.BackColor = Color.Red
        Catch ex As Exception
            ' Bármilyen más váratlan hiba
            vMixStatus = False
            TextBoxvMix.Text = "x"
            TextBoxvMix.BackColor = Color.Red
        End Try

    End Sub


    ''' <summary>
    ''' Generation counter: each start takes the next number, and a loop keeps running only while
    ''' its number is still the latest.
    ''' </summary>
    Private hatterFrissitesKor As Integer
    ''' <summary>
    ''' Refreshes the display form's background image every Hatterfrissites_gyakorisag_adat ms while
    ''' the flag is set. Example: loop 1 runs and StopBackgroundImageUpdater clears the flag. A new
    ''' start before loop 1 wakes sets the flag and makes generation 2. Loop 1 wakes, sees 1 ≠ 2 and
    ''' exits, and its Finally leaves the flag alone, so loop 2 keeps going.
    ''' </summary>
    Public Async Function StartBackgroundImageUpdaterAsync() As Task

        If HatterkepFrissites_aktiv Then Return  ' ha már fut, nem indul újra
        HatterkepFrissites_aktiv = True
        hatterFrissitesKor += 1
        Dim kor As Integer = hatterFrissitesKor ' a later start replaces this loop

        Try

            While True

                ' While the display form is closed or hidden, the refresh is skipped but the loop
                ' keeps waiting.
                If KijelzoFormAktivEsLathato() AndAlso HatterkepFrissites_aktiv Then
                    kijelzoForm.UpdateBackgroundImage()

                End If
                Await Task.Delay(Hatterfrissites_gyakorisag_adat)

                If Not HatterkepFrissites_aktiv OrElse kor <> hatterFrissitesKor Then
                    Exit While
                End If
            End While

        Finally
            ' Only the latest loop clears the flag, so an older loop that exits cannot stop a
            ' newer one.
            If kor = hatterFrissitesKor Then HatterkepFrissites_aktiv = False
        End Try

    End Function

    'vmix-nek küldése
    Private Async Sub KuldesVmixnek()
        ' Pushes the shown timer text into a text field of the input through a SetText request. It
        ' sends only when the last poll succeeded, an input file was chosen rather than the "Click
        ' to load" placeholder, and a text block name is set.
        If vMixStatus AndAlso Not (GtzipFajlnev_adat = "Click to load" OrElse String.IsNullOrEmpty(SelectedTextBlock_adat)) Then

            Try
                If MmssToggle_aktiv = True Then
                    ' The first three characters ("hh:") are dropped, so "01:05:09" becomes
                    ' "05:09".
                    VisszaSzamlaloAPI = TextboxDisplayTimer.Text.Substring(3)
                Else
                    VisszaSzamlaloAPI = TextboxDisplayTimer.Text
                End If

                ' Every part is URL-escaped, and SelectedName is the block name plus ".Text"; for
                ' example, block "Time" becomes "Time.Text".
                Dim fullApiUrl = $"http://{vMixIPandPort}/api/?Function=SetText" &
                                 $"&Input={Uri.EscapeDataString(GtzipFajlnev_adat)}" &
                                 $"&SelectedName={Uri.EscapeDataString(SelectedTextBlock_adat & ".Text")}" &
                                 $"&Value={Uri.EscapeDataString(VisszaSzamlaloAPI)}"
                Using response As HttpResponseMessage = Await vmix_http_kliens.GetAsync(fullApiUrl)
                    If Not response.IsSuccessStatusCode Then
                        ' Turns an error status into an exception so that all failures end in the
                        ' same silent Catch blocks; the next tick sends again.
                        Throw New HttpRequestException($"HTTP {(CInt(response.StatusCode))}: {response.ReasonPhrase}")
                    End If
                End Using
            Catch ex As TaskCanceledException
                ' --- Időtúllépés (timeout) ---
            Catch ex As HttpRequestException
                ' --- HTTP vagy hálózati hiba ---
            Catch ex As Exception
                ' --- Egyéb váratlan hiba ---
            End Try

        End If
    End Sub


    'H2R-nek küldése
    Private Async Sub H2R_frissit()
        ' Posts the shown timer text as a JSON cue update to an HTTP service on the local machine,
        ' addressed by H2RprojektID and H2Rgrafika. Errors are ignored, and the next tick sends
        ' again.
        Dim url As String
        Dim content As StringContent

        url = $"http://localhost:4001/h2r-graphics/{H2RprojektID}/updateCue/{H2Rgrafika}"

        ' JSON-ba küldendő adatok
        Dim timestamp = DateTimeOffset.UtcNow.ToUnixTimeMilliseconds() ' ezredmásodperc-alapú timestamp generálás
        Dim data As String

        ' Ini: Mm:ss kivágása:
        If H2RMmssToggle_aktiv = True Then
            data = TextboxDisplayTimer.Text.Substring(3) ' levágja az első 3 karaktert, óra nélkül. (clocknál is jó, csak akkor innen kellene levágatni az ner hogy óra nélkül)
        Else
            data = TextboxDisplayTimer.Text
        End If

        ' Example: content type "text" and data "05:09" give
        ' {"update":{"text":"05:09"},"updatedAt":<milliseconds>}. Doubled quotes and braces are
        ' the VB and interpolation escapes.
        Dim jsonMessage = $"{{""update"":{{""{H2Rgrafika_tartalomtipus}"":""{data}""}},""updatedAt"":{timestamp}}}"

        content = New StringContent(jsonMessage, Encoding.UTF8, "application/json")

        Try
            ' The response is disposed without being read; failures are swallowed.
            Using response As HttpResponseMessage = Await H2R_http_kliens.PostAsync(url, content)
            End Using
        Catch ex As Exception
            ' --- H2R váratlan hiba ---
        End Try
    End Sub

End Class

End Namespace
