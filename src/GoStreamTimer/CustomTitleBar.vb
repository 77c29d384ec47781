Namespace GoStreamTimer
''' <summary>
''' Title bar for the borderless forms: shows the title, moves the form while dragged, and has a
''' minimise and a close button.
''' </summary>
Public Class CustomTitleBar

    Public Shared Sub CreateCustomTitleBar(form As Form, title As String)
        form.Text = title

        Dim titleBar As New Panel With {
            .Name = "CustomTitleBar",
            .Dock = DockStyle.Top,
            .Height = 32,
            .BackColor = Color.FromArgb(30, 30, 30)
        }

        Dim titleLabel As New Label With {
            .Name = "TitleLabel",
            .Text = title,
            .AutoSize = False,
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Padding = New Padding(8, 0, 0, 0),
            .Font = New Font("Segoe UI", 10.0F, FontStyle.Bold),
            .ForeColor = Color.White
        }

        ' The close and minimise buttons differ only in name, text and what a click does.
        Dim makeButton = Function(name As String, text As String) As Button
                             Dim button As New Button With {
                                 .Name = name,
                                 .Text = text,
                                 .Dock = DockStyle.Right,
                                 .Width = 40,
                                 .FlatStyle = FlatStyle.Flat,
                                 .ForeColor = Color.White,
                                 .TabStop = False
                             }
                             button.FlatAppearance.BorderSize = 0
                             Return button
                         End Function

        Dim closeButton As Button = makeButton("CloseButton", "✕")
        AddHandler closeButton.Click, Sub(s, e) form.Close()

        Dim minimizeButton As Button = makeButton("MinimizeButton", "—")
        AddHandler minimizeButton.Click, Sub(s, e) form.WindowState = FormWindowState.Minimized

        ' Dragging moves the form by as much as the mouse has moved from where it was pressed.
        Dim dragStart As Point
        Dim down As MouseEventHandler = Sub(s, e) dragStart = e.Location
        Dim move As MouseEventHandler = Sub(s, e)
                                            If e.Button = MouseButtons.Left Then
                                                form.Location = New Point(form.Left + e.X - dragStart.X, form.Top + e.Y - dragStart.Y)
                                            End If
                                        End Sub

        For Each c As Control In {titleBar, titleLabel}
            AddHandler c.MouseDown, down
            AddHandler c.MouseMove, move
        Next

        titleBar.Controls.Add(titleLabel)
        titleBar.Controls.Add(minimizeButton)
        titleBar.Controls.Add(closeButton)
        form.Controls.Add(titleBar)
    End Sub

End Class
End Namespace
