Imports System.Net.Http
Imports System.Reflection
Imports System.Text.Json.Nodes
Imports System.Threading
Imports ClosedXML.Excel

''' <summary>
''' Base of the tests that drive the forms. Each test starts from no i-lastdata.json and the
''' shipped ZentaLix.xlsx beside the exe. While it pumps messages, a watcher records every modal
''' dialog (MessageBox, UpdateForm, file dialogs) and closes it, unless OnDialog deals with it.
''' At the end every open form is closed.
''' </summary>
Public MustInherit Class UiTest
    Implements IDisposable

    Protected Shared ReadOnly Dir As String = Application.StartupPath
    Protected Shared ReadOnly JsonPath As String = Path.Combine(Dir, "i-lastdata.json")
    Protected Shared ReadOnly XlsxPath As String = Path.Combine(Dir, "ZentaLix.xlsx")
    Private Shared shippedXlsx As Byte()

    Protected ReadOnly Dialogs As New List(Of String)
    Protected ReadOnly Errors As New List(Of Exception)
    Protected OnDialog As Func(Of Form, Boolean)
    Private watcher As Windows.Forms.Timer
    Private ReadOnly seen As New Dictionary(Of Form, Date)

    Sub New()
        If shippedXlsx Is Nothing Then shippedXlsx = File.ReadAllBytes(XlsxPath)
        File.WriteAllBytes(XlsxPath, shippedXlsx)
        File.Delete(JsonPath)
    End Sub

    ''' <summary>Pumps messages for ms milliseconds, or until the condition holds.</summary>
    Protected Function Pump(ms As Integer, Optional until As Func(Of Boolean) = Nothing) As Boolean
        If watcher Is Nothing Then
            SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
            AddHandler Application.ThreadException, AddressOf OnThreadException
            watcher = New Windows.Forms.Timer With {.Interval = 50}
            AddHandler watcher.Tick, AddressOf Watch
            watcher.Start()
        End If
        Dim sw = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If until IsNot Nothing AndAlso until() Then Return True
            Thread.Sleep(5)
        Loop While sw.ElapsedMilliseconds < ms
        Return until Is Nothing
    End Function

    ''' <summary>
    ''' Starts the main form as the program does and lets its Load finish: the last thing it joins
    ''' is the vMix check's Tick handler, after the spreadsheet and the address.
    ''' </summary>
    Protected Function StartMain(Optional json As String = Nothing) As GoStreamTimer.GoStreamTimer
        If json IsNot Nothing Then File.WriteAllText(JsonPath, json)
        Pump(0)
        Dim main As New GoStreamTimer.GoStreamTimer()
        main.Show()
        Assert.True(Pump(10000, Function() Field(main.vMixCheckTimer, "Tick") IsNot Nothing))
        Pump(50)
        Return main
    End Function

    Protected Function OpenSettings(main As GoStreamTimer.GoStreamTimer) As Timer_Settings
        main.ButtonSettings.PerformClick()
        Dim form = Application.OpenForms.OfType(Of Timer_Settings)().Single()
        Assert.True(Pump(3000, Function() Not CBool(Field(form, "loading"))))
        Return form
    End Function

    ''' <summary>Raises a control's event through its protected On... method, as a user's action would.</summary>
    Protected Shared Sub Raise(target As Control, method As String, e As EventArgs)
        target.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic).
            First(Function(m) m.Name = method AndAlso m.GetParameters().Length = 1).Invoke(target, {e})
    End Sub

    Protected Shared Sub Wheel(target As Control, delta As Integer)
        Raise(target, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, delta))
    End Sub

    Protected Shared Sub Mouse(target As Control, method As String, button As MouseButtons, x As Integer, y As Integer)
        Raise(target, method, New MouseEventArgs(button, 1, x, y, 0))
    End Sub

    ''' <summary>A private field of the program, read where no control shows it.</summary>
    Protected Shared Function Field(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Protected Shared Function Saved() As JsonNode
        Return JsonNode.Parse(File.ReadAllText(JsonPath))
    End Function

    Protected Shared Sub WriteXlsx(target As String, ParamArray rows As String()())
        Using wb As New XLWorkbook()
            Dim ws = wb.AddWorksheet("Sheet1")
            ws.Cell(1, 1).Value = "Title"
            ws.Cell(1, 2).Value = "Timer"
            For i = 0 To rows.Length - 1
                ws.Cell(i + 2, 1).Value = rows(i)(0)
                ws.Cell(i + 2, 2).SetValue(rows(i)(1))
            Next
            wb.SaveAs(target)
        End Using
    End Sub

    ''' <summary>A dialog handler that picks this file in the file dialog.</summary>
    Protected Shared Function PickFile(file As String) As Func(Of Form, Boolean)
        Return Function(dialog)
                   Dim open = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Open")
                   If open Is Nothing Then Return False
                   dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   open.PerformClick()
                   Return True
               End Function
    End Function

    Private Sub Watch(sender As Object, e As EventArgs)
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal Then Continue For
            ' A file dialog is answered once it has settled (Mono's file view makes thumbnails
            ' on a thread of its own); a dialog still open after that is closed.
            If Not seen.ContainsKey(f) Then
                seen(f) = Date.Now
                Dialogs.Add(f.GetType().Name & ": " & f.Text)
            ElseIf (Date.Now - seen(f)).TotalSeconds > 3 OrElse OnDialog Is Nothing Then
                f.Close()
            ElseIf (Date.Now - seen(f)).TotalSeconds > 0.5 AndAlso Not OnDialog(f) Then
                f.Close()
            End If
        Next
    End Sub

    Private Sub OnThreadException(sender As Object, e As ThreadExceptionEventArgs)
        Errors.Add(e.Exception)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        OnDialog = Nothing
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.IsDisposed Then f.Close()
        Next
        Pump(50)
        watcher?.Dispose()
        RemoveHandler Application.ThreadException, AddressOf OnThreadException
        ' Closing the main form disposes the program's shared HTTP clients; the next test
        ' gets new ones, as a new start of the program would.
        Dim program = GetType(GoStreamTimer.GoStreamTimer).Assembly.GetType("GoStreamTimer.SajatHasznosModule")
        For Each name In {"H2R_http_kliens", "vmix_http_kliens"}
            program.GetField(name).SetValue(Nothing, New HttpClient With {.Timeout = TimeSpan.FromSeconds(2)})
        Next
        If Errors.Count > 0 Then Throw New AggregateException(Errors)
    End Sub
End Class
