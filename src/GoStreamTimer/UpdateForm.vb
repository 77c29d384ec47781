' Shows a dialog with a message and a clickable address. The title reads as a donation prompt or
' as an update notice, depending on the address given. Clicking the link opens that stored address
' through the shell.
Namespace GoStreamTimer
Public Class UpdateForm
    Private ReadOnly _updateUrl As String
    Public Sub New(message As String, updateUrl As String)
        InitializeComponent()
        _updateUrl = updateUrl


        ' The title depends only on an exact match with one fixed address; every other address
        ' gets the update title.
        If _updateUrl = "https://donate.example/timer" Then
            CustomTitleBar.CreateCustomTitleBar(Me, "Donation")
        Else
            ' Egyedi címsor létrehozása
            CustomTitleBar.CreateCustomTitleBar(Me, "Update available")
        End If

        ' Üzenet és link beállítása
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.lblMessage.Text = message
        Me.LinkLabel.Text = updateUrl
        Me.LinkLabel.LinkBehavior = LinkBehavior.HoverUnderline
        AddHandler Me.LinkLabel.LinkClicked, AddressOf LinkLabel_LinkClicked
        Me.btnOK.DialogResult = DialogResult.OK
        Me.AcceptButton = Me.btnOK
    End Sub

    Private Sub LinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ' Megnyitja az URL-t az alapértelmezett böngészőben
        Try
            ' UseShellExecute has the system open the address with its default handler; any
            ' failure is shown in a message box.
            Process.Start(New ProcessStartInfo(_updateUrl) With {.UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show("Failed to open the link: " & ex.Message)
        End Try
    End Sub

    Private Sub UpdateForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
End Class
End Namespace
