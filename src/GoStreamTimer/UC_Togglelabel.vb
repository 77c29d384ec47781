Imports System.ComponentModel

Namespace GoStreamTimer
''' <summary>
''' Child controls are built in code here; the constructor's 36x22 size replaces the designer size.
''' </summary>
Public Class UC_Togglelabel
    Inherits System.Windows.Forms.UserControl


    ' Belső tér, ahol a kiírás vagy tartalmak gyűjtve vannak
    Private panelContainer As Panel
    Private labelDisplay As Label
    Private _checked As Boolean = False

    ' Esemény, ha változik a Checked tulajdonság
    Public Event CheckedChanged As EventHandler

    ' Konstruktor
    Public Sub New()
        ' Alapértelmezett méret
        Me.Size = New Size(36, 22)

        ' Belső panel (hátteret és állapotjelzést tartalmaz)
        panelContainer = New Panel() With {
            .BackColor = Color.FromArgb(70, 70, 70),
            .Dock = DockStyle.Fill
        }
        ' The panel fills the control, and its colour shows as the frame around the inset label.
        Me.Controls.Add(panelContainer)

        ' Felirat hozzáadása
        labelDisplay = New Label() With {
            .Text = "g",
            .Font = New Font("Webdings", 7, FontStyle.Regular),
            .BackColor = Color.FromArgb(50, 50, 50),
            .ForeColor = Color.FromArgb(90, 90, 90),
            .AutoSize = False,
            .Location = New Point(2, 2)
        }
        ' The label sits 2 px in and is sized 4 px smaller, leaving a 2 px panel frame on each
        ' side.
        panelContainer.Controls.Add(labelDisplay)

        ' Mérethez tartozó logika
        UpdateLabelSize()

        ' Alapértelmezett megjelenítés
        UpdateAppearance()

        ' The initial sizing above runs before this handler exists, so it is called directly.
        AddHandler Me.Resize, AddressOf UC_ToggleLabel_Resize
        AddHandler Me.Click, AddressOf ToggleClicked
        AddHandler panelContainer.Click, AddressOf ToggleClicked
        ' Any of the three surfaces can receive the click, so each one toggles.
        AddHandler labelDisplay.Click, AddressOf ToggleClicked
    End Sub

    ' Checked tulajdonság
    <Browsable(True), Category("Appearance"), Description("A vezérlő be- vagy kikapcsolt állapota.")>
    Public Property Checked As Boolean
        Get
            Return _checked
        End Get
        Set(value As Boolean)
            ' Assigning the current value does nothing: no repaint and no CheckedChanged event.
            If _checked <> value Then
                _checked = value
                UpdateAppearance()
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ' Kattintás kezelése
    Private Sub ToggleClicked(sender As Object, e As EventArgs)
        Checked = Not Checked
    End Sub

    ' Megjelenés frissítése az aktuális állapot alapján
    Private Sub UpdateAppearance()
        If _checked Then
            ' Bekapcsolt állapot
            panelContainer.BackColor = Color.White
            labelDisplay.ForeColor = Color.White
            labelDisplay.TextAlign = ContentAlignment.TopRight
        Else
            ' Kikapcsolt állapot
            panelContainer.BackColor = Color.FromArgb(90, 90, 90)
            ' When off, the text colour matches the frame colour; when on, both are white.
            labelDisplay.ForeColor = Color.FromArgb(90, 90, 90)
            labelDisplay.TextAlign = ContentAlignment.TopLeft
        End If
    End Sub

    ' Általános méretezés frissítése
    Private Sub UC_ToggleLabel_Resize(sender As Object, e As EventArgs)
        UpdateLabelSize()
    End Sub

    ' A felirat méretének beállítása
    Private Sub UpdateLabelSize()
        ' A labelDisplay szélessége és magassága
        Dim width As Integer = Me.Width - 4
        ' For the default 36x22 size the label becomes 32x18.
        Dim height As Integer = Me.Height - 4

        ' A labelDisplay méretének beállítása
        labelDisplay.Size = New Size(width, height)
    End Sub

    ' Betűtípus beállítása - ha az felhasználó frissíti a betűtípust dizájn módban
    <Browsable(True), Category("Appearance"), Description("A felirat betűtípusa.")>
    Public Overrides Property Font As Font
        Get
            ' Font reads and writes the inner label's font, not the base control's font. Before the
            ' constructor has made the label (while it adds the panel), the base control's font.
            Return If(labelDisplay?.Font, MyBase.Font)
        End Get
        Set(value As Font)
            labelDisplay.Font = value
            UpdateAppearance()
            Me.Invalidate()
        End Set
    End Property

End Class
End Namespace
