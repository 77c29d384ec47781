' Shows a timer label on a borderless, always-on-top form over a picture box, taking its font,
' colour, position and background image from the settings object and the main form, both of which
' must be assigned before the form loads. FrissitTimerBeallitasokat applies these settings. It
' either centres the label on the screen or places it at the saved coordinates, then calls
' UpdateBackgroundImage, which reloads the image only when the file's last write time changes. The
' user can move the label by dragging it with the left mouse button, which shows a dashed
' reversible frame in screen coordinates, or with the arrow keys. Each move restarts a 300 ms
' timer, so the position is saved once movement pauses, and releasing the mouse saves it at once.
Imports GoStreamTimer
Imports System.IO
Namespace GoStreamTimer
Public Class GoStreamTimer_Display
    Public Property MainForm As GoStreamTimer
    Public Property settings As TimerSettingsManager
    ''' <summary>
    ''' Works as a debounce: each Stop/Start pushes the save back 300 ms, so a burst of moves ends
    ''' in a single save.
    ''' </summary>
    Private pozicioMentoTimer As New Timer With {.Interval = 300}
    ''' <summary>
    ''' MinValue means no image is loaded yet, so the first existing file always differs and is
    ''' loaded.
    ''' </summary>
    Private lastBackgroundImageWriteTime As DateTime = DateTime.MinValue

    Private Sub GoStreamTimer_Display_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Ablak megjelenítés beállítása
        Me.FormBorderStyle = FormBorderStyle.None
        Me.TopMost = True

        ' Making the label a child of PictureBox1 lets its Transparent back colour show the
        ' picture box's image instead of the form.
        LabelTimer.Parent = PictureBox1
        LabelTimer.BackColor = Color.Transparent
        LabelTimer.BringToFront()

        UpdateBackgroundImage()

    End Sub

    Sub New()
        InitializeComponent()
        Me.DoubleBuffered = True ' Csökkenti a villogást
        AddHandler pozicioMentoTimer.Tick, AddressOf PozicioMentoTimer_Tick
    End Sub

    Public Sub FrissitTimerBeallitasokat()
        Try
            LabelTimer.Font = New Font(settings.FontFamily, settings.FontSize, FontStyle.Regular)
            LabelTimer.ForeColor = settings.FontColor

            If MainForm.AlignCentre_aktiv Then

                ' AutoSize is turned on before the position is computed, so Width and Height
                ' already fit the current text and font.
                LabelTimer.AutoSize = True
                LabelTimer.TextAlign = ContentAlignment.MiddleCenter
                Dim screenBounds = Screen.FromControl(Me).Bounds
                ' For a 1920 wide screen and a 200 wide label, X is (1920-200)\2 = 860. Scaling
                ' the height by 1.35 puts the label slightly above the true vertical centre.
                LabelTimer.Location = New Point((screenBounds.Width - LabelTimer.Width) \ 2, (screenBounds.Height - LabelTimer.Height * 1.35) \ 2)

            Else
                ' 660 and 470 are passed as the fallback coordinates.
                Dim xPos As Integer = settings.GetInteger("XPosition", 660)
                Dim yPos As Integer = settings.GetInteger("YPosition", 470)
                LabelTimer.Location = New Point(xPos, yPos)
            End If
            PictureBox1.BackColor = settings.PictureBoxBackColor ' PictureBox háttérszín frissítése
            UpdateBackgroundImage() ' Képfrissítés meghívása

        Catch ex As Exception
            MessageBox.Show("Frissítési hiba: " & ex.Message)
        End Try
    End Sub


    Public Sub UpdateBackgroundImage()
        Try
            ' Közvetlen PictureBox frissítés szálbiztos módon
            Dim imagePath As String = settings.SelectedImage

            ' An empty path or a missing file falls to the Else branch, which clears the image.
            If Not String.IsNullOrEmpty(imagePath) AndAlso File.Exists(imagePath) Then
                Dim currentWriteTime As DateTime = File.GetLastWriteTime(imagePath)

                ' Csak akkor frissítünk, ha a fájl megváltozott vagy még nincs betöltve
                If currentWriteTime <> lastBackgroundImageWriteTime Then
                    ' The old image is disposed before it is replaced, so repeated reloads release
                    ' the previous bitmap.
                    SzalbiztosVezerloBeallitas(PictureBox1, Sub(pb)
                                                                If pb.BackgroundImage IsNot Nothing Then
                                                                    pb.BackgroundImage.Dispose()
                                                                    pb.BackgroundImage = Nothing
                                                                End If
                                                                ' FileStream használata, hogy ne zárva tartsa a fájlt
                                                                Using fs As New FileStream(imagePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                                                    ' Copying into a new Bitmap and disposing the
                                                                    ' original means the displayed image does not depend
                                                                    ' on the stream, which closes at End Using.
                                                                    Dim originalImage = System.Drawing.Image.FromStream(fs)
                                                                    pb.BackgroundImage = New Bitmap(originalImage)
                                                                    originalImage.Dispose()
                                                                End Using
                                                            End Sub)
                    ' The write time is recorded after loading, so later calls with an unchanged
                    ' file skip the reload.
                    lastBackgroundImageWriteTime = currentWriteTime
                End If
            Else
                ' Törlés, ha nincs kép
                SzalbiztosVezerloBeallitas(PictureBox1, Sub(pb)
                                                            If pb.BackgroundImage IsNot Nothing Then
                                                                pb.BackgroundImage.Dispose()
                                                                pb.BackgroundImage = Nothing
                                                            End If
                                                        End Sub)
                ' Resetting this means a file that reappears later is loaded again, even if its
                ' write time is unchanged.
                lastBackgroundImageWriteTime = DateTime.MinValue
            End If
        Catch ex As Exception
            ' Ne szakítsa meg a program fő futását.
        End Try
    End Sub


    ' --- Drag & Drop Handlerek ---
    Private dragging As Boolean = False
    Private startPoint As Point
    Private currentRect As Rectangle
    Private labelStart As Point

    Private Sub LabelTimer_MouseDown(sender As Object, e As MouseEventArgs) Handles LabelTimer.MouseDown
        If e.Button = MouseButtons.Left Then
            dragging = True
            labelStart = LabelTimer.Location
            ' Dragging turns off centring, so the next settings refresh uses the saved X/Y instead
            ' of re-centring.
            MainForm.AlignCentre_aktiv = False

            ' Rubber band kezdőpont beállítása képernyő koordinátákban
            startPoint = LabelTimer.PointToScreen(e.Location)
            ' Az aktuális téglalap inicializálása képernyő koordinátákban
            currentRect = New Rectangle(LabelTimer.PointToScreen(Point.Empty), LabelTimer.Size)

            ' DrawReversibleFrame inverts the pixels, so drawing the same rectangle a second time
            ' erases it. MouseMove and MouseUp rely on this pairing.
            ControlPaint.DrawReversibleFrame(currentRect, Color.Black, FrameStyle.Dashed)
        End If
    End Sub

    Private Sub LabelTimer_MouseMove(sender As Object, e As MouseEventArgs) Handles LabelTimer.MouseMove
        If dragging Then
            ' Régi keret törlése
            ControlPaint.DrawReversibleFrame(currentRect, Color.Black, FrameStyle.Dashed)

            ' Aktuális egér pozíció screen coordinátákban
            Dim currentPos As Point = LabelTimer.PointToScreen(e.Location)
            ' The deltas are measured from the previous mouse position, because startPoint is
            ' updated on every move. Moving from (100,100) to (105,98) shifts the frame 5 right
            ' and 2 up.
            Dim deltaX As Integer = currentPos.X - startPoint.X
            Dim deltaY As Integer = currentPos.Y - startPoint.Y

            ' Frissítjük a téglalap koordinátáit
            currentRect.X += deltaX
            currentRect.Y += deltaY

            ' Új keret rajzolása
            ControlPaint.DrawReversibleFrame(currentRect, Color.Black, FrameStyle.Dashed)

            ' Frissítjük a kezdőpontot és a label mozgatását
            startPoint = currentPos

            ' Label mozgatása a formon belül (client coordinátákban)
            Dim clientPoint As Point = Me.PointToClient(New Point(currentRect.X, currentRect.Y))
            ' The frame's screen corner is converted to form client coordinates before it is
            ' assigned as the label's location.
            LabelTimer.Location = clientPoint

            ' Pozíció mentése időzítve
            pozicioMentoTimer.Stop()
            pozicioMentoTimer.Start()
        End If
    End Sub

    Private Sub LabelTimer_MouseUp(sender As Object, e As MouseEventArgs) Handles LabelTimer.MouseUp
        If dragging Then
            ' Drawing the last frame again erases it before the final position is applied.
            ControlPaint.DrawReversibleFrame(currentRect, Color.Black, FrameStyle.Dashed) ' Törli a keretet
            dragging = False

            ' Átváltjuk a téglalap pozícióját screen koordinátákból a formon belüli client koordinátákba
            Dim clientPos As Point = Me.PointToClient(New Point(currentRect.X, currentRect.Y))
            LabelTimer.Location = clientPos

            ' Saves immediately on release, in addition to any pending timer save.
            SaveLabelPosition()
        End If
    End Sub

    Private Sub PozicioMentoTimer_Tick(sender As Object, e As EventArgs)
        ' The timer is stopped first so it fires only once per pause.
        pozicioMentoTimer.Stop()
        SaveLabelPosition()
    End Sub

    ''' <summary>
    ''' Left and Top are relative to the label's parent, PictureBox1. Any failure in saving is
    ''' ignored.
    ''' </summary>
    Private Sub SaveLabelPosition()
        Try
            settings.SetInteger("XPosition", LabelTimer.Left)
            settings.SetInteger("YPosition", LabelTimer.Top)
            settings.Save() ' Beállítások mentése
        Catch ex As Exception
            ' Csendes hibakezelés
        End Try
    End Sub

    Private Sub GoStreamTimer_Display_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Holding Shift moves the label 10 pixels; otherwise it moves 1 pixel.
        Dim moveAmount As Integer = If(e.Shift, 10, 1)
        Select Case e.KeyCode
            Case Keys.Up
                LabelTimer.Top -= moveAmount
            Case Keys.Down
                LabelTimer.Top += moveAmount
            Case Keys.Left
                LabelTimer.Left -= moveAmount
            Case Keys.Right
                LabelTimer.Left += moveAmount
            Case Else
                ' Other keys return before the timer restarts and leave e.Handled false, so
                ' nothing is saved for them.
                Return
        End Select
        pozicioMentoTimer.Stop()
        pozicioMentoTimer.Start()
        e.Handled = True
    End Sub
End Class
End Namespace
