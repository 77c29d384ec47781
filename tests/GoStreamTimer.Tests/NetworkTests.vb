Imports System.Collections.Concurrent
Imports System.IO.Compression
Imports System.Net
Imports System.Text
Imports System.Threading

''' <summary>
''' vMix and H2R Graphics, each against a listener that records what the program sends.
''' GoStreamTimer takes its vMix address from the first network interface that is up, so these
''' run only inside a network namespace of their own: tests/run.sh makes it, with the address in
''' GST_NETNS_ADDR, and the H2R listener sits on that namespace's own 127.0.0.1.
''' </summary>
<Trait("Category", "netns")>
Public Class NetworkTests
    Inherits UiTest

    ''' <summary>
    ''' Every URL of the 8088 listener is built from this namespace address, which the program also
    ''' shows in IPlabel.
    ''' </summary>
    Private Shared ReadOnly Address As String = Environment.GetEnvironmentVariable("GST_NETNS_ADDR")

    <Fact>
    Sub VmixGetsTheTimeInTheTimerBlockOfTheGtzipInput()
        ' Three TextBlock names, in document order, give the combo box three items to list.
        Dim gtzip = WriteGtzip("Timer.gtzip", "<Document><TextBlock Name=""Title""/><TextBlock Name=""Clock time""/><TextBlock Name=""Timer1""/></Document>")
        Dim main = StartMain()
        Assert.Equal(Address, main.IPlabel.Text)
        ' The listener answers every request with the same small XML document, whatever the URL.
        Using vmix As New Listener($"http://{Address}:8088/", Function(url) "<vmix><inputs/></vmix>")
            Dim settings = OpenSettings(main)
            OnDialog = PickFile(gtzip)
            Raise(settings.LabelGtzipPath, "OnClick", EventArgs.Empty)
            Assert.Equal({"Title", "Clock time", "Timer1"}, settings.TextBlockComboBox.Items.Cast(Of String)())
            ' The block chosen by default is Timer1, not the first item in the list.
            Assert.Equal("Timer1", settings.TextBlockComboBox.SelectedItem)

            Raise(settings.Label_vMix, "OnClick", EventArgs.Empty)
            Raise(settings.Label_mmss, "OnClick", EventArgs.Empty)
            Assert.True(Pump(3000, Function() main.TextBoxvMix.BackColor = Color.Green))
            main.TextBoxTimer.Text = "00:10:00"
            main.ButtonStartTimer.PerformClick()
            ' A GET's recorded body is empty, hence the trailing space; with mm:ss on, 00:10:00
            ' after one tick is sent as 09:59, and the input is named by the gtzip file name.
            Assert.True(Pump(3000, Function() vmix.Requests.Contains("GET /api/?Function=SetText&Input=Timer.gtzip&SelectedName=Timer1.Text&Value=09:59 ")))
        End Using
    End Sub

    <Fact>
    Sub VmixStatusFollowsTheHostAndTheIpClickCopiesItsAddress()
        Dim main = StartMain()
        Assert.Equal(Address, main.IPlabel.Text)
        Dim settings = OpenSettings(main)
        ' A gtzip holding only readme.txt and no document.xml is refused with an Error message
        ' box.
        OnDialog = PickFile(WriteGtzip("Empty.gtzip", Nothing))
        Raise(settings.LabelGtzipPath, "OnClick", EventArgs.Empty)
        Assert.Equal("MessageBoxForm: Error", Dialogs.Last())
        Using vmix As New Listener($"http://{Address}:8088/", Function(url) "<vmix/>")
            Raise(settings.Label_vMix, "OnClick", EventArgs.Empty)
            Assert.True(Pump(3000, Function() main.TextBoxvMix.BackColor = Color.Green AndAlso main.TextBoxvMix.Text = ""))
            Raise(main.IPlabel, "OnClick", EventArgs.Empty)
            ' The copied address has no trailing slash, unlike the listener's prefix.
            Assert.Equal($"http://{Address}:8088", Clipboard.GetText())
        End Using
        ' Leaving the Using closes the listener, and within 5000 ms the status turns red and shows
        ' an x.
        Assert.True(Pump(5000, Function() main.TextBoxvMix.BackColor = Color.Red AndAlso main.TextBoxvMix.Text = "x"))
    End Sub

    ''' <summary>
    ''' Two cues carry their text in "text" and the message cue in "body"; the lower_third cue is
    ''' left out of the combo box below.
    ''' </summary>
    Const Projects = "{""p1"":{""name"":""Show"",""cues"":[" &
        "{""id"":""c1"",""type"":""utility_large_text"",""label"":""Clock"",""text"":"""",""colour"":""red""}," &
        "{""id"":""c2"",""type"":""lower_third"",""label"":""Name"",""text"":""""}," &
        "{""id"":""c3"",""type"":""message"",""label"":""Note"",""body"":""""}]}}"

    <Fact>
    Sub H2rListsCuesShowsHidesAndGetsTheTimeEveryTick()
        ' The + prefix takes port 4001 under any host name; only /api/projects gets the project
        ' list, and other paths get an empty object.
        Using h2r As New Listener("http://+:4001/", Function(url) If(url = "/api/projects", Projects, "{}"))
            Dim main = StartMain()
            Dim settings = OpenSettings(main)
            Assert.Equal({"c1 (Clock)", "c3 (Note)"}, settings.CuesCombobox.Items.Cast(Of String)())
            ' Loading picks the project, the first listed cue and that cue's content field.
            Assert.Equal({"p1", "c1", "text"}, {main.H2RprojektID, main.H2Rgrafika, main.H2Rgrafika_tartalomtipus})

            settings.ButtonH2RShow.PerformClick()
            settings.ButtonH2RHide.PerformClick()
            Raise(settings.ButtonH2Rszovegkuldes, "OnClick", EventArgs.Empty)
            ' Four requests: the project list, show, hide and the text update.
            Assert.True(Pump(2000, Function() h2r.Requests.Count >= 4))
            Assert.Contains("POST /api/p1/graphic/c1/show ", h2r.Requests)
            Assert.Contains("POST /api/p1/graphic/c1/hide ", h2r.Requests)
            ' Only the start is matched, because updatedAt changes with each send.
            Assert.Contains(h2r.Requests, Function(r) r.StartsWith("POST /h2r-graphics/p1/updateCue/c1 {""update"":{""text"":""Video100""},""updatedAt"":"))

            Raise(settings.UC_Togglelabel_H2REnable, "OnClick", EventArgs.Empty)
            Raise(settings.UC_Togglelabel_H2Rmmss, "OnClick", EventArgs.Empty)
            main.TextBoxTimer.Text = "00:10:00"
            main.ButtonStartTimer.PerformClick()
            ' With sending and mm:ss on, each tick posts the remaining time to the chosen cue.
            Assert.True(Pump(3000, Function() h2r.Requests.Any(Function(r) r.StartsWith("POST /h2r-graphics/p1/updateCue/c1 {""update"":{""text"":""09:59""}"))))
        End Using
    End Sub

    <Fact>
    Sub H2rChoiceIsRestoredWhenTheSettingsReopen()
        Using h2r As New Listener("http://+:4001/", Function(url) Projects)
            Dim main = StartMain()
            Dim settings = OpenSettings(main)
            settings.CuesCombobox.SelectedIndex = 1
            ' Choosing the message cue also switches the content field to "body".
            Assert.Equal({"c3", "body"}, {main.H2Rgrafika, main.H2Rgrafika_tartalomtipus})
            settings.ButtonH2RRefresh.PerformClick() ' the lists are filled again, the choice stays
            Assert.False(Pump(1000, Function() main.H2Rgrafika <> "c3"))
            ' Two requests means the refresh fetched the projects once more, and the chosen cue
            ' stayed selected.
            Assert.Equal({"2", "c3 (Note)"}, {h2r.Requests.Count.ToString(), settings.CuesCombobox.SelectedItem})
            settings.Close()
            settings = OpenSettings(main)
            Assert.Equal("c3 (Note)", settings.CuesCombobox.SelectedItem)
        End Using
    End Sub

    Private Shared Function WriteGtzip(name As String, document As String) As String
        Dim file = Path.Combine(Directory.CreateDirectory(Path.Combine(Dir, "titles")).FullName, name)
        Using zip As New ZipArchive(IO.File.Create(file), ZipArchiveMode.Create)
            ' With no document the archive holds only readme.txt, which the empty-gtzip test
            ' relies on.
            Using w As New StreamWriter(zip.CreateEntry(If(document Is Nothing, "readme.txt", "document.xml")).Open())
                w.Write(If(document, "no title here"))
            End Using
        End Using
        Return file
    End Function

    ''' <summary>Answers every request and keeps "METHOD url body" of each.</summary>
    Private Class Listener
        Implements IDisposable
        Private ReadOnly http As New HttpListener()
        ''' <summary>
        ''' A concurrent queue, because the serving thread adds entries while the test thread reads
        ''' them.
        ''' </summary>
        Public ReadOnly Requests As New ConcurrentQueue(Of String)

        Sub New(prefix As String, answer As Func(Of String, String))
            http.Prefixes.Add(prefix)
            http.Start()
            ' A background thread, so a listener left running does not keep the test process
            ' alive.
            Dim serve As New Thread(
                Sub()
                    Try
                        Do
                            ' GetContext blocks until a request comes; once Dispose closes the
                            ' listener it throws, and the empty Catch ends the thread.
                            Dim ctx = http.GetContext()
                            Dim body = New StreamReader(ctx.Request.InputStream).ReadToEnd()
                            ' The URL is stored unescaped, so assertions can match values such as
                            ' 09:59 with a plain colon; the answer function still gets the raw
                            ' URL.
                            Requests.Enqueue($"{ctx.Request.HttpMethod} {Uri.UnescapeDataString(ctx.Request.RawUrl)} {body}")
                            Dim bytes = Encoding.UTF8.GetBytes(answer(ctx.Request.RawUrl))
                            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                            ctx.Response.Close()
                        Loop
                    Catch ex As Exception
                    End Try
                End Sub) With {.IsBackground = True}
            serve.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            http.Close()
        End Sub
    End Class
End Class
