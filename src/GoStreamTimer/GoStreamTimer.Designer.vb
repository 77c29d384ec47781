Namespace GoStreamTimer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GoStreamTimer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GoStreamTimer))
        Kijelzo_button = New Button()
        kepernyo_ellenorzes = New Button()
        kepernyo_valaszto_combo = New ComboBox()
        xlsx_prev = New Button()
        xlsx_next = New Button()
        TextBoxTimer = New TextBox()
        ColorDialog1 = New ColorDialog()
        ButtonStartTimer = New Button()
        ButtonPauseTimer = New Button()
        ButtonHHInc = New Button()
        ButtonHHDec = New Button()
        ButtonMMInc = New Button()
        ButtonMMDec = New Button()
        ButtonSSInc = New Button()
        ButtonSSDec = New Button()
        Panel1 = New Panel()
        Panel2 = New Panel()
        TextBoxCountdownTo = New TextBox()
        RadioButtonCountdownTo = New RadioButton()
        RadioButtonTimer = New RadioButton()
        ButtonHHInc2 = New Button()
        ButtonMMInc2 = New Button()
        ButtonSSInc2 = New Button()
        ButtonHHDec2 = New Button()
        ButtonMMDec2 = New Button()
        ButtonSSDec2 = New Button()
        Panel3 = New Panel()
        RadioButtonTime = New RadioButton()
        TextBoxExactTime = New TextBox()
        LabelFocus = New Label()
        TextboxDisplayTimer = New TextBox()
        ButtonStopTimer = New Button()
        TextBoxvMix = New TextBox()
        RadioButtonStopper = New RadioButton()
        Label_vMix = New Label()
        IPlabel = New Label()
        LabelIPAddress = New Label()
        ButtonSettings = New Button()
        LabelExcelTitle = New Label()
        SuspendLayout()
        ' 
        ' Kijelzo_button
        ' 
        Kijelzo_button.BackColor = Color.DimGray
        Kijelzo_button.FlatAppearance.BorderColor = Color.Black
        Kijelzo_button.FlatStyle = FlatStyle.Flat
        Kijelzo_button.Font = New Font("Arial Black", 9F, FontStyle.Bold)
        Kijelzo_button.ForeColor = SystemColors.ButtonFace
        Kijelzo_button.Location = New Point(15, 432)
        Kijelzo_button.Name = "Kijelzo_button"
        Kijelzo_button.Size = New Size(116, 28)
        Kijelzo_button.TabIndex = 14
        Kijelzo_button.Text = "Display"
        Kijelzo_button.UseVisualStyleBackColor = False
        ' 
        ' kepernyo_ellenorzes
        ' 
        kepernyo_ellenorzes.BackColor = Color.DimGray
        kepernyo_ellenorzes.FlatAppearance.BorderColor = Color.Black
        kepernyo_ellenorzes.FlatStyle = FlatStyle.Flat
        kepernyo_ellenorzes.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        kepernyo_ellenorzes.ForeColor = SystemColors.ButtonFace
        kepernyo_ellenorzes.Location = New Point(140, 432)
        kepernyo_ellenorzes.Name = "kepernyo_ellenorzes"
        kepernyo_ellenorzes.Size = New Size(93, 28)
        kepernyo_ellenorzes.TabIndex = 46
        kepernyo_ellenorzes.Text = "Identify"
        kepernyo_ellenorzes.UseVisualStyleBackColor = False
        ' 
        ' kepernyo_valaszto_combo
        ' 
        kepernyo_valaszto_combo.BackColor = SystemColors.ControlDarkDark
        kepernyo_valaszto_combo.FlatStyle = FlatStyle.Flat
        kepernyo_valaszto_combo.Font = New Font("Segoe UI", 11F)
        kepernyo_valaszto_combo.ForeColor = SystemColors.Window
        kepernyo_valaszto_combo.FormattingEnabled = True
        kepernyo_valaszto_combo.Location = New Point(242, 432)
        kepernyo_valaszto_combo.Name = "kepernyo_valaszto_combo"
        kepernyo_valaszto_combo.Size = New Size(90, 28)
        kepernyo_valaszto_combo.TabIndex = 48
        kepernyo_valaszto_combo.Text = "Display 2"
        ' 
        ' xlsx_prev
        ' 
        xlsx_prev.BackColor = Color.DimGray
        xlsx_prev.FlatAppearance.BorderColor = Color.Black
        xlsx_prev.FlatStyle = FlatStyle.Flat
        xlsx_prev.Font = New Font("Arial Black", 9.75F, FontStyle.Bold)
        xlsx_prev.ForeColor = SystemColors.ButtonFace
        xlsx_prev.Location = New Point(15, 381)
        xlsx_prev.Name = "xlsx_prev"
        xlsx_prev.Size = New Size(29, 29)
        xlsx_prev.TabIndex = 50
        xlsx_prev.Text = "◀"
        xlsx_prev.UseVisualStyleBackColor = False
        ' 
        ' xlsx_next
        ' 
        xlsx_next.BackColor = Color.DimGray
        xlsx_next.FlatAppearance.BorderColor = Color.Black
        xlsx_next.FlatStyle = FlatStyle.Flat
        xlsx_next.Font = New Font("Arial Black", 9.75F, FontStyle.Bold)
        xlsx_next.ForeColor = SystemColors.ButtonFace
        xlsx_next.Location = New Point(305, 381)
        xlsx_next.Name = "xlsx_next"
        xlsx_next.Size = New Size(29, 29)
        xlsx_next.TabIndex = 51
        xlsx_next.Text = "▶"
        xlsx_next.UseVisualStyleBackColor = False
        ' 
        ' TextBoxTimer
        ' 
        TextBoxTimer.BackColor = Color.Black
        TextBoxTimer.BorderStyle = BorderStyle.None
        TextBoxTimer.Font = New Font("Segoe UI", 25F)
        TextBoxTimer.ForeColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        TextBoxTimer.Location = New Point(189, 132)
        TextBoxTimer.Margin = New Padding(0)
        TextBoxTimer.Multiline = True
        TextBoxTimer.Name = "TextBoxTimer"
        TextBoxTimer.ReadOnly = True
        TextBoxTimer.Size = New Size(146, 46)
        TextBoxTimer.TabIndex = 53
        TextBoxTimer.Text = "00:00:00"
        TextBoxTimer.TextAlign = HorizontalAlignment.Center
        ' 
        ' ButtonStartTimer
        ' 
        ButtonStartTimer.BackColor = Color.DimGray
        ButtonStartTimer.FlatAppearance.BorderColor = Color.Black
        ButtonStartTimer.FlatStyle = FlatStyle.Flat
        ButtonStartTimer.ForeColor = SystemColors.ButtonFace
        ButtonStartTimer.Location = New Point(15, 480)
        ButtonStartTimer.Name = "ButtonStartTimer"
        ButtonStartTimer.Size = New Size(80, 30)
        ButtonStartTimer.TabIndex = 61
        ButtonStartTimer.Text = "Start"
        ButtonStartTimer.UseVisualStyleBackColor = False
        ' 
        ' ButtonPauseTimer
        ' 
        ButtonPauseTimer.BackColor = Color.DimGray
        ButtonPauseTimer.FlatAppearance.BorderColor = Color.Black
        ButtonPauseTimer.FlatStyle = FlatStyle.Flat
        ButtonPauseTimer.ForeColor = SystemColors.ButtonFace
        ButtonPauseTimer.Location = New Point(103, 480)
        ButtonPauseTimer.Name = "ButtonPauseTimer"
        ButtonPauseTimer.Size = New Size(80, 30)
        ButtonPauseTimer.TabIndex = 62
        ButtonPauseTimer.Text = "Pause"
        ButtonPauseTimer.UseVisualStyleBackColor = False
        ' 
        ' ButtonHHInc
        ' 
        ButtonHHInc.BackColor = Color.Transparent
        ButtonHHInc.FlatAppearance.BorderSize = 0
        ButtonHHInc.FlatStyle = FlatStyle.Flat
        ButtonHHInc.Font = New Font("Segoe UI", 20.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(238))
        ButtonHHInc.Location = New Point(208, 96)
        ButtonHHInc.Name = "ButtonHHInc"
        ButtonHHInc.Size = New Size(25, 44)
        ButtonHHInc.TabIndex = 64
        ButtonHHInc.Text = "▲"
        ButtonHHInc.TextAlign = ContentAlignment.TopCenter
        ButtonHHInc.UseVisualStyleBackColor = False
        ' 
        ' ButtonHHDec
        ' 
        ButtonHHDec.BackColor = Color.Transparent
        ButtonHHDec.FlatAppearance.BorderSize = 0
        ButtonHHDec.FlatStyle = FlatStyle.Flat
        ButtonHHDec.Font = New Font("Segoe UI", 20.25F)
        ButtonHHDec.Location = New Point(208, 167)
        ButtonHHDec.Name = "ButtonHHDec"
        ButtonHHDec.Size = New Size(25, 44)
        ButtonHHDec.TabIndex = 65
        ButtonHHDec.Text = "▼"
        ButtonHHDec.UseVisualStyleBackColor = False
        ' 
        ' ButtonMMInc
        ' 
        ButtonMMInc.BackColor = Color.Transparent
        ButtonMMInc.FlatAppearance.BorderSize = 0
        ButtonMMInc.FlatStyle = FlatStyle.Flat
        ButtonMMInc.Font = New Font("Segoe UI", 20.25F)
        ButtonMMInc.Location = New Point(251, 95)
        ButtonMMInc.Name = "ButtonMMInc"
        ButtonMMInc.Size = New Size(25, 44)
        ButtonMMInc.TabIndex = 66
        ButtonMMInc.Text = "▲"
        ButtonMMInc.UseVisualStyleBackColor = False
        ' 
        ' ButtonMMDec
        ' 
        ButtonMMDec.BackColor = Color.Transparent
        ButtonMMDec.FlatAppearance.BorderSize = 0
        ButtonMMDec.FlatStyle = FlatStyle.Flat
        ButtonMMDec.Font = New Font("Segoe UI", 20.25F)
        ButtonMMDec.Location = New Point(251, 167)
        ButtonMMDec.Name = "ButtonMMDec"
        ButtonMMDec.Size = New Size(25, 44)
        ButtonMMDec.TabIndex = 67
        ButtonMMDec.Text = "▼"
        ButtonMMDec.UseVisualStyleBackColor = False
        ' 
        ' ButtonSSInc
        ' 
        ButtonSSInc.BackColor = Color.Transparent
        ButtonSSInc.FlatAppearance.BorderSize = 0
        ButtonSSInc.FlatStyle = FlatStyle.Flat
        ButtonSSInc.Font = New Font("Segoe UI", 20.25F)
        ButtonSSInc.Location = New Point(294, 95)
        ButtonSSInc.Name = "ButtonSSInc"
        ButtonSSInc.Size = New Size(25, 44)
        ButtonSSInc.TabIndex = 68
        ButtonSSInc.Text = "▲"
        ButtonSSInc.UseVisualStyleBackColor = False
        ' 
        ' ButtonSSDec
        ' 
        ButtonSSDec.BackColor = Color.Transparent
        ButtonSSDec.FlatAppearance.BorderSize = 0
        ButtonSSDec.FlatStyle = FlatStyle.Flat
        ButtonSSDec.Font = New Font("Segoe UI", 20.25F)
        ButtonSSDec.Location = New Point(294, 167)
        ButtonSSDec.Name = "ButtonSSDec"
        ButtonSSDec.Size = New Size(25, 44)
        ButtonSSDec.TabIndex = 69
        ButtonSSDec.Text = "▼"
        ButtonSSDec.UseVisualStyleBackColor = False
        ' 
        ' Panel1
        ' 
        Panel1.Location = New Point(192, 95)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(140, 15)
        Panel1.TabIndex = 70
        ' 
        ' Panel2
        ' 
        Panel2.Location = New Point(192, 201)
        Panel2.Name = "Panel2"
        Panel2.Size = New Size(140, 14)
        Panel2.TabIndex = 71
        ' 
        ' TextBoxCountdownTo
        ' 
        TextBoxCountdownTo.BackColor = Color.Black
        TextBoxCountdownTo.BorderStyle = BorderStyle.None
        TextBoxCountdownTo.Font = New Font("Segoe UI", 25F)
        TextBoxCountdownTo.ForeColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        TextBoxCountdownTo.Location = New Point(189, 238)
        TextBoxCountdownTo.Margin = New Padding(0)
        TextBoxCountdownTo.Multiline = True
        TextBoxCountdownTo.Name = "TextBoxCountdownTo"
        TextBoxCountdownTo.ReadOnly = True
        TextBoxCountdownTo.Size = New Size(146, 46)
        TextBoxCountdownTo.TabIndex = 72
        TextBoxCountdownTo.Text = "00:00:00"
        TextBoxCountdownTo.TextAlign = HorizontalAlignment.Center
        ' 
        ' RadioButtonCountdownTo
        ' 
        RadioButtonCountdownTo.AutoSize = True
        RadioButtonCountdownTo.Font = New Font("Segoe UI", 12F)
        RadioButtonCountdownTo.ForeColor = SystemColors.ButtonHighlight
        RadioButtonCountdownTo.Location = New Point(15, 254)
        RadioButtonCountdownTo.Name = "RadioButtonCountdownTo"
        RadioButtonCountdownTo.Size = New Size(127, 25)
        RadioButtonCountdownTo.TabIndex = 74
        RadioButtonCountdownTo.Text = "Countdown to"
        RadioButtonCountdownTo.UseVisualStyleBackColor = True
        ' 
        ' RadioButtonTimer
        ' 
        RadioButtonTimer.AutoSize = True
        RadioButtonTimer.Checked = True
        RadioButtonTimer.Font = New Font("Segoe UI", 12F)
        RadioButtonTimer.ForeColor = SystemColors.ButtonHighlight
        RadioButtonTimer.Location = New Point(15, 149)
        RadioButtonTimer.Name = "RadioButtonTimer"
        RadioButtonTimer.Size = New Size(68, 25)
        RadioButtonTimer.TabIndex = 75
        RadioButtonTimer.TabStop = True
        RadioButtonTimer.Text = "Timer"
        RadioButtonTimer.UseVisualStyleBackColor = True
        ' 
        ' ButtonHHInc2
        ' 
        ButtonHHInc2.BackColor = Color.Transparent
        ButtonHHInc2.FlatAppearance.BorderSize = 0
        ButtonHHInc2.FlatStyle = FlatStyle.Flat
        ButtonHHInc2.Font = New Font("Segoe UI", 20.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(238))
        ButtonHHInc2.Location = New Point(208, 201)
        ButtonHHInc2.Name = "ButtonHHInc2"
        ButtonHHInc2.Size = New Size(25, 44)
        ButtonHHInc2.TabIndex = 76
        ButtonHHInc2.Text = "▲"
        ButtonHHInc2.TextAlign = ContentAlignment.TopCenter
        ButtonHHInc2.UseVisualStyleBackColor = False
        ' 
        ' ButtonMMInc2
        ' 
        ButtonMMInc2.BackColor = Color.Transparent
        ButtonMMInc2.FlatAppearance.BorderSize = 0
        ButtonMMInc2.FlatStyle = FlatStyle.Flat
        ButtonMMInc2.Font = New Font("Segoe UI", 20.25F)
        ButtonMMInc2.Location = New Point(251, 201)
        ButtonMMInc2.Name = "ButtonMMInc2"
        ButtonMMInc2.Size = New Size(25, 44)
        ButtonMMInc2.TabIndex = 77
        ButtonMMInc2.Text = "▲"
        ButtonMMInc2.UseVisualStyleBackColor = False
        ' 
        ' ButtonSSInc2
        ' 
        ButtonSSInc2.BackColor = Color.Transparent
        ButtonSSInc2.FlatAppearance.BorderSize = 0
        ButtonSSInc2.FlatStyle = FlatStyle.Flat
        ButtonSSInc2.Font = New Font("Segoe UI", 20.25F)
        ButtonSSInc2.Location = New Point(294, 201)
        ButtonSSInc2.Name = "ButtonSSInc2"
        ButtonSSInc2.Size = New Size(25, 44)
        ButtonSSInc2.TabIndex = 78
        ButtonSSInc2.Text = "▲"
        ButtonSSInc2.UseVisualStyleBackColor = False
        ' 
        ' ButtonHHDec2
        ' 
        ButtonHHDec2.BackColor = Color.Transparent
        ButtonHHDec2.FlatAppearance.BorderSize = 0
        ButtonHHDec2.FlatStyle = FlatStyle.Flat
        ButtonHHDec2.Font = New Font("Segoe UI", 20.25F)
        ButtonHHDec2.Location = New Point(208, 273)
        ButtonHHDec2.Name = "ButtonHHDec2"
        ButtonHHDec2.Size = New Size(25, 44)
        ButtonHHDec2.TabIndex = 79
        ButtonHHDec2.Text = "▼"
        ButtonHHDec2.UseVisualStyleBackColor = False
        ' 
        ' ButtonMMDec2
        ' 
        ButtonMMDec2.BackColor = Color.Transparent
        ButtonMMDec2.FlatAppearance.BorderSize = 0
        ButtonMMDec2.FlatStyle = FlatStyle.Flat
        ButtonMMDec2.Font = New Font("Segoe UI", 20.25F)
        ButtonMMDec2.Location = New Point(251, 273)
        ButtonMMDec2.Name = "ButtonMMDec2"
        ButtonMMDec2.Size = New Size(25, 44)
        ButtonMMDec2.TabIndex = 80
        ButtonMMDec2.Text = "▼"
        ButtonMMDec2.UseVisualStyleBackColor = False
        ' 
        ' ButtonSSDec2
        ' 
        ButtonSSDec2.BackColor = Color.Transparent
        ButtonSSDec2.FlatAppearance.BorderSize = 0
        ButtonSSDec2.FlatStyle = FlatStyle.Flat
        ButtonSSDec2.Font = New Font("Segoe UI", 20.25F)
        ButtonSSDec2.Location = New Point(294, 273)
        ButtonSSDec2.Name = "ButtonSSDec2"
        ButtonSSDec2.Size = New Size(25, 44)
        ButtonSSDec2.TabIndex = 81
        ButtonSSDec2.Text = "▼"
        ButtonSSDec2.UseVisualStyleBackColor = False
        ' 
        ' Panel3
        ' 
        Panel3.Location = New Point(189, 309)
        Panel3.Name = "Panel3"
        Panel3.Size = New Size(140, 11)
        Panel3.TabIndex = 72
        ' 
        ' RadioButtonTime
        ' 
        RadioButtonTime.AutoSize = True
        RadioButtonTime.Font = New Font("Segoe UI", 12F)
        RadioButtonTime.ForeColor = SystemColors.ButtonHighlight
        RadioButtonTime.Location = New Point(15, 337)
        RadioButtonTime.Name = "RadioButtonTime"
        RadioButtonTime.Size = New Size(98, 25)
        RadioButtonTime.TabIndex = 82
        RadioButtonTime.Text = "Exact time"
        RadioButtonTime.UseVisualStyleBackColor = True
        ' 
        ' TextBoxExactTime
        ' 
        TextBoxExactTime.BackColor = Color.Black
        TextBoxExactTime.BorderStyle = BorderStyle.None
        TextBoxExactTime.Font = New Font("Segoe UI", 25F)
        TextBoxExactTime.ForeColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        TextBoxExactTime.Location = New Point(189, 320)
        TextBoxExactTime.Margin = New Padding(0)
        TextBoxExactTime.Multiline = True
        TextBoxExactTime.Name = "TextBoxExactTime"
        TextBoxExactTime.ReadOnly = True
        TextBoxExactTime.Size = New Size(146, 46)
        TextBoxExactTime.TabIndex = 85
        TextBoxExactTime.Text = "00:00:00"
        TextBoxExactTime.TextAlign = HorizontalAlignment.Center
        ' 
        ' LabelFocus
        ' 
        LabelFocus.ForeColor = SystemColors.ButtonFace
        LabelFocus.Location = New Point(196, 478)
        LabelFocus.Name = "LabelFocus"
        LabelFocus.Size = New Size(42, 34)
        LabelFocus.TabIndex = 87
        LabelFocus.Text = "Hide focus"
        LabelFocus.TextAlign = ContentAlignment.MiddleCenter
        LabelFocus.Visible = False
        ' 
        ' TextboxDisplayTimer
        ' 
        TextboxDisplayTimer.BackColor = Color.Black
        TextboxDisplayTimer.BorderStyle = BorderStyle.None
        TextboxDisplayTimer.Font = New Font("Segoe UI", 35F)
        TextboxDisplayTimer.ForeColor = Color.Lime
        TextboxDisplayTimer.Location = New Point(15, 44)
        TextboxDisplayTimer.Margin = New Padding(0)
        TextboxDisplayTimer.Multiline = True
        TextboxDisplayTimer.Name = "TextboxDisplayTimer"
        TextboxDisplayTimer.ReadOnly = True
        TextboxDisplayTimer.Size = New Size(322, 62)
        TextboxDisplayTimer.TabIndex = 88
        TextboxDisplayTimer.Text = "00:00:00"
        TextboxDisplayTimer.TextAlign = HorizontalAlignment.Center
        ' 
        ' ButtonStopTimer
        ' 
        ButtonStopTimer.BackColor = Color.DimGray
        ButtonStopTimer.FlatAppearance.BorderColor = Color.Black
        ButtonStopTimer.FlatStyle = FlatStyle.Flat
        ButtonStopTimer.ForeColor = SystemColors.ButtonFace
        ButtonStopTimer.Location = New Point(252, 480)
        ButtonStopTimer.Name = "ButtonStopTimer"
        ButtonStopTimer.Size = New Size(80, 30)
        ButtonStopTimer.TabIndex = 89
        ButtonStopTimer.Text = "Stop"
        ButtonStopTimer.UseVisualStyleBackColor = False
        ' 
        ' TextBoxvMix
        ' 
        TextBoxvMix.BackColor = Color.Red
        TextBoxvMix.BorderStyle = BorderStyle.None
        TextBoxvMix.Location = New Point(57, 574)
        TextBoxvMix.Name = "TextBoxvMix"
        TextBoxvMix.Size = New Size(15, 16)
        TextBoxvMix.TabIndex = 94
        TextBoxvMix.Text = "x"
        TextBoxvMix.TextAlign = HorizontalAlignment.Center
        ' 
        ' RadioButtonStopper
        ' 
        RadioButtonStopper.AutoSize = True
        RadioButtonStopper.Font = New Font("Segoe UI", 12F)
        RadioButtonStopper.ForeColor = SystemColors.ButtonHighlight
        RadioButtonStopper.Location = New Point(15, 198)
        RadioButtonStopper.Name = "RadioButtonStopper"
        RadioButtonStopper.Size = New Size(100, 25)
        RadioButtonStopper.TabIndex = 98
        RadioButtonStopper.Text = "Stopwatch"
        RadioButtonStopper.UseVisualStyleBackColor = True
        ' 
        ' Label_vMix
        ' 
        Label_vMix.AutoSize = True
        Label_vMix.Font = New Font("Segoe UI", 11F)
        Label_vMix.ForeColor = SystemColors.ButtonFace
        Label_vMix.Location = New Point(13, 572)
        Label_vMix.Name = "Label_vMix"
        Label_vMix.Size = New Size(40, 20)
        Label_vMix.TabIndex = 108
        Label_vMix.Text = "vMix"
        ' 
        ' IPlabel
        ' 
        IPlabel.BackColor = Color.Black
        IPlabel.Font = New Font("Segoe UI", 11F)
        IPlabel.ForeColor = Color.Lime
        IPlabel.Location = New Point(142, 571)
        IPlabel.Name = "IPlabel"
        IPlabel.Size = New Size(127, 23)
        IPlabel.TabIndex = 109
        IPlabel.Text = "127.127.127.127"
        IPlabel.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' LabelIPAddress
        ' 
        LabelIPAddress.AutoSize = True
        LabelIPAddress.Font = New Font("Segoe UI", 11F)
        LabelIPAddress.ForeColor = SystemColors.ButtonFace
        LabelIPAddress.Location = New Point(80, 572)
        LabelIPAddress.Name = "LabelIPAddress"
        LabelIPAddress.Size = New Size(56, 20)
        LabelIPAddress.TabIndex = 111
        LabelIPAddress.Text = "vMix IP"
        ' 
        ' ButtonSettings
        ' 
        ButtonSettings.BackColor = Color.DimGray
        ButtonSettings.FlatAppearance.BorderColor = Color.Black
        ButtonSettings.FlatStyle = FlatStyle.Flat
        ButtonSettings.ForeColor = SystemColors.ButtonFace
        ButtonSettings.Location = New Point(15, 531)
        ButtonSettings.Name = "ButtonSettings"
        ButtonSettings.Size = New Size(317, 25)
        ButtonSettings.TabIndex = 112
        ButtonSettings.Text = "Settings"
        ButtonSettings.UseVisualStyleBackColor = False
        ' 
        ' LabelExcelTitle
        ' 
        LabelExcelTitle.BackColor = Color.Black
        LabelExcelTitle.Font = New Font("Segoe UI", 13F)
        LabelExcelTitle.ForeColor = Color.Lime
        LabelExcelTitle.Location = New Point(48, 381)
        LabelExcelTitle.Name = "LabelExcelTitle"
        LabelExcelTitle.Size = New Size(251, 29)
        LabelExcelTitle.TabIndex = 113
        LabelExcelTitle.Text = "click to load Excel"
        LabelExcelTitle.TextAlign = ContentAlignment.TopCenter
        ' 
        ' GoStreamTimer
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(45), CByte(45), CByte(45))
        ClientSize = New Size(351, 607)
        Controls.Add(LabelExcelTitle)
        Controls.Add(ButtonSettings)
        Controls.Add(LabelIPAddress)
        Controls.Add(IPlabel)
        Controls.Add(TextBoxvMix)
        Controls.Add(Label_vMix)
        Controls.Add(RadioButtonStopper)
        Controls.Add(ButtonStopTimer)
        Controls.Add(TextboxDisplayTimer)
        Controls.Add(LabelFocus)
        Controls.Add(TextBoxExactTime)
        Controls.Add(RadioButtonTime)
        Controls.Add(Panel3)
        Controls.Add(Panel2)
        Controls.Add(Panel1)
        Controls.Add(TextBoxCountdownTo)
        Controls.Add(ButtonSSDec2)
        Controls.Add(ButtonMMDec2)
        Controls.Add(ButtonHHDec2)
        Controls.Add(ButtonSSInc2)
        Controls.Add(ButtonMMInc2)
        Controls.Add(ButtonHHInc2)
        Controls.Add(RadioButtonTimer)
        Controls.Add(RadioButtonCountdownTo)
        Controls.Add(TextBoxTimer)
        Controls.Add(ButtonSSDec)
        Controls.Add(ButtonSSInc)
        Controls.Add(ButtonMMDec)
        Controls.Add(ButtonMMInc)
        Controls.Add(ButtonHHDec)
        Controls.Add(ButtonHHInc)
        Controls.Add(ButtonPauseTimer)
        Controls.Add(ButtonStartTimer)
        Controls.Add(xlsx_next)
        Controls.Add(xlsx_prev)
        Controls.Add(kepernyo_valaszto_combo)
        Controls.Add(kepernyo_ellenorzes)
        Controls.Add(Kijelzo_button)
        FormBorderStyle = FormBorderStyle.None
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        KeyPreview = True
        MinimumSize = New Size(350, 39)
        Name = "GoStreamTimer"
        StartPosition = FormStartPosition.Manual
        Text = "FENVONEX▶Timer"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents Kijelzo_button As Button
    Friend WithEvents xlsx_next As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents kepernyo_ellenorzes As Button
    Friend WithEvents kepernyo_valaszto_combo As ComboBox
    Friend WithEvents xlsx_prev As Button
    Friend WithEvents TextBoxTimer As TextBox
    Friend WithEvents ColorDialog1 As ColorDialog
    Friend WithEvents ButtonStartTimer As Button
    Friend WithEvents ButtonPauseTimer As Button
    Friend WithEvents ButtonHHInc As Button
    Friend WithEvents ButtonHHDec As Button
    Friend WithEvents ButtonMMInc As Button
    Friend WithEvents ButtonMMDec As Button
    Friend WithEvents ButtonSSInc As Button
    Friend WithEvents ButtonSSDec As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents TextBoxCountdownTo As TextBox
    Friend WithEvents RadioButtonCountdownTo As RadioButton
    Friend WithEvents RadioButtonTimer As RadioButton
    Friend WithEvents ButtonHHInc2 As Button
    Friend WithEvents ButtonMMInc2 As Button
    Friend WithEvents ButtonSSInc2 As Button
    Friend WithEvents ButtonHHDec2 As Button
    Friend WithEvents ButtonMMDec2 As Button
    Friend WithEvents ButtonSSDec2 As Button
    Friend WithEvents Panel3 As Panel
    Friend WithEvents RadioButtonTime As RadioButton
    Friend WithEvents TextBoxExactTime As TextBox
    Friend WithEvents LabelFocus As Label
    Friend WithEvents TextboxDisplayTimer As TextBox
    Friend WithEvents ButtonStopTimer As Button
    Friend WithEvents TextBoxvMix As TextBox
    Friend WithEvents RadioButtonStopper As RadioButton
    Friend WithEvents Label_vMix As Label
    Friend WithEvents IPlabel As Label
    Friend WithEvents LabelIPAddress As Label
    Friend WithEvents ButtonSettings As Button
    Friend WithEvents LabelExcelTitle As Label
End Class
End Namespace
