Namespace GoStreamTimer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GoStreamTimer_Display
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        LabelTimer = New Label()
        PictureBox1 = New PictureBox()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' LabelTimer
        ' 
        LabelTimer.AutoSize = True
        LabelTimer.Font = New Font("Segoe UI", 85F)
        LabelTimer.ForeColor = SystemColors.ButtonHighlight
        LabelTimer.Location = New Point(36, 52)
        LabelTimer.Name = "LabelTimer"
        LabelTimer.Size = New Size(480, 152)
        LabelTimer.TabIndex = 0
        LabelTimer.Text = "00:00:00"
        LabelTimer.TextAlign = ContentAlignment.TopCenter
        ' 
        ' PictureBox1
        ' 
        PictureBox1.BackColor = Color.Black
        PictureBox1.BackgroundImageLayout = ImageLayout.Center
        PictureBox1.Location = New Point(0, 0)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(1920, 1080)
        PictureBox1.TabIndex = 1
        PictureBox1.TabStop = False
        ' 
        ' GoStreamTimer_Display
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = SystemColors.ControlDarkDark
        BackgroundImageLayout = ImageLayout.Center
        ClientSize = New Size(1904, 1041)
        ControlBox = False
        Controls.Add(LabelTimer)
        Controls.Add(PictureBox1)
        KeyPreview = True
        MaximumSize = New Size(1920, 1080)
        MinimumSize = New Size(1918, 1030)
        Name = "GoStreamTimer_Display"
        ShowIcon = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "GoStreamTimer_Display"
        TopMost = True
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub


    Friend WithEvents LabelTimer As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As PictureBox
End Class
End Namespace
