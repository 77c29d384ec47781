Imports System.Drawing.Drawing2D

Namespace GoStreamTimer
Public Class ToggleLabel
    ' Ellenőrizhető, hogy melyik állapotban van a vezérlő
    Private _Checked As Boolean = False

    ' Keret beállításai
    Private borderColor As Color = Color.Gray
    Private borderThickness As Integer = 2

    ' Esemény, amely akkor triggerelődik, ha az állapot megváltozik
    Public Event CheckedChanged As EventHandler

    Public Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            ' Assigning the current value does nothing: no repaint and no CheckedChanged event.
            If _Checked <> value Then
                _Checked = value
                UpdateAppearance()
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Load resets the label's layout properties, so it must finish with UpdateAppearance below.
    ''' </summary>
    Private Sub ToggleLabel_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Padding beállítása 0, 0, 0, 0
        lblDisplay.Padding = New Padding(0, 0, 0, 0)

        ' Bejegyzés a felhasználói élményhez: Az AutoSize beállítása false
        lblDisplay.AutoSize = False
        lblDisplay.TextAlign = ContentAlignment.MiddleLeft

        ' DockStyle beállítása None
        lblDisplay.Dock = DockStyle.None

        ' This must follow the TextAlign reset above, or a control checked before Load would show
        ' left-aligned.
        UpdateAppearance()
    End Sub

    ''' <summary>
    ''' Both states keep the same glyph text; only colour, alignment and border colour show the
    ''' state.
    ''' </summary>
    Private Sub UpdateAppearance()
        If _Checked Then
            lblDisplay.Text = "g"
            lblDisplay.ForeColor = Color.White
            lblDisplay.TextAlign = ContentAlignment.MiddleRight
            borderColor = Color.White
        Else
            lblDisplay.Text = "g"
            lblDisplay.ForeColor = Color.Gray
            lblDisplay.TextAlign = ContentAlignment.MiddleLeft
            borderColor = Color.Gray
        End If
        borderThickness = 2
        ' Invalidate so Paint redraws the border in the new colour.
        Invalidate()
    End Sub

    Private Sub ToggleLabel_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Az egyéni keret színének beállítása
        Using borderPen As New Pen(borderColor, borderThickness)
            borderPen.Alignment = PenAlignment.Center ' Alakítás középre igazítása
            ' With thickness 2 the offset is 1, so a 33x19 label at (2,2) gets a 35x21 rectangle
            ' at (1,1).
            Dim offset As Integer = borderThickness \ 2 ' Értékek elkölöaltotése a lábpontok miatt

            Dim rect As New Rectangle(
             lblDisplay.Left - offset,
             lblDisplay.Top - offset,
             lblDisplay.Width + borderThickness,
             lblDisplay.Height + borderThickness
             )
            ' Keret rajzolása a vezérlő köré
            e.Graphics.DrawRectangle(borderPen, rect)
        End Using
    End Sub

    ''' <summary>
    ''' The label covers most of the surface, so clicks on it must toggle too.
    ''' </summary>
    Private Sub ToggleLabel_Click(sender As Object, e As EventArgs) Handles Me.Click, lblDisplay.Click
        Checked = Not Checked
    End Sub

End Class
End Namespace
