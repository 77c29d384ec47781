Namespace GoStreamTimer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Timer_Settings
    Inherits System.Windows.Forms.Form

    'Form felülírása a komponensek törlésére.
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

    'Kötelező a Windows Form-tervezőhöz
    Private components As System.ComponentModel.IContainer

    'MEGJEGYZÉS: Az alábbi eljárás kötelező a Windows Form-tervezőhöz.
    'A módosítást a Windows Form-tervező segítségével végezheti el.  
    'Ne használja a kódszerkesztőt a módosításhoz.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Label1 = New Label()
        numFontSize = New NumericUpDown()
        cmbFontFamily = New ComboBox()
        Label2 = New Label()
        BtnColorPicker = New Button()
        btnSelectImage = New Button()
        Label3 = New Label()
        TextBlockComboBox = New ComboBox()
        Label_vMix = New Label()
        UC_Togglelabel_vMixEnable = New UC_Togglelabel()
        Label_mmss = New Label()
        UC_Togglelabel_vMixmmss = New UC_Togglelabel()
        UC_Togglelabel_FlashesTimer = New UC_Togglelabel()
        Label_flashes = New Label()
        Label_centre = New Label()
        UC_Togglelabel_TimerCentre = New UC_Togglelabel()
        GroupBoxTimerSettings = New GroupBox()
        btnClearImage = New Button()
        btnPictureBoxColor = New Button()
        Label11 = New Label()
        TextBox_background_refresh = New TextBox()
        UC_Togglelabel_background_frissites = New UC_Togglelabel()
        Label10 = New Label()
        TextBoxTimerSpeed = New TextBox()
        Label5 = New Label()
        LabelSpeed = New Label()
        GroupBoxvMixSettings = New GroupBox()
        Labelgtzip = New Label()
        LabelGtzipPath = New Label()
        GroupBox1 = New GroupBox()
        ButtonH2RRefresh = New Button()
        Label9 = New Label()
        Label6 = New Label()
        ComboBoxH2Rprojects = New ComboBox()
        ButtonH2Rszovegkuldes = New Button()
        ButtonH2RHide = New Button()
        ButtonH2RShow = New Button()
        ElementsCombobox = New ComboBox()
        CuesCombobox = New ComboBox()
        Label4 = New Label()
        Label7 = New Label()
        UC_Togglelabel_H2Rmmss = New UC_Togglelabel()
        UC_Togglelabel_H2REnable = New UC_Togglelabel()
        Label8 = New Label()
        CType(numFontSize, ComponentModel.ISupportInitialize).BeginInit()
        GroupBoxTimerSettings.SuspendLayout()
        GroupBoxvMixSettings.SuspendLayout()
        GroupBox1.SuspendLayout()
        SuspendLayout()
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Font = New Font("Segoe UI", 11F)
        Label1.ForeColor = SystemColors.ButtonFace
        Label1.Location = New Point(247, 27)
        Label1.Name = "Label1"
        Label1.Size = New Size(36, 20)
        Label1.TabIndex = 116
        Label1.Text = "Size"
        ' 
        ' numFontSize
        ' 
        numFontSize.BackColor = Color.DimGray
        numFontSize.Font = New Font("Segoe UI", 11F)
        numFontSize.ForeColor = SystemColors.ButtonFace
        numFontSize.Location = New Point(283, 24)
        numFontSize.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
        numFontSize.Name = "numFontSize"
        numFontSize.Size = New Size(51, 27)
        numFontSize.TabIndex = 115
        numFontSize.Value = New Decimal(New Integer() {100, 0, 0, 0})
        ' 
        ' cmbFontFamily
        ' 
        cmbFontFamily.BackColor = Color.DimGray
        cmbFontFamily.Font = New Font("Segoe UI", 11F)
        cmbFontFamily.ForeColor = SystemColors.ButtonFace
        cmbFontFamily.FormattingEnabled = True
        cmbFontFamily.Items.AddRange(New Object() {"Arial"})
        cmbFontFamily.Location = New Point(11, 23)
        cmbFontFamily.Name = "cmbFontFamily"
        cmbFontFamily.Size = New Size(225, 28)
        cmbFontFamily.TabIndex = 114
        cmbFontFamily.Text = "Arial"
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Font = New Font("Segoe UI", 11F)
        Label2.ForeColor = SystemColors.ButtonFace
        Label2.Location = New Point(341, 27)
        Label2.Name = "Label2"
        Label2.Size = New Size(45, 20)
        Label2.TabIndex = 118
        Label2.Text = "Color"
        ' 
        ' BtnColorPicker
        ' 
        BtnColorPicker.BackColor = Color.DimGray
        BtnColorPicker.FlatStyle = FlatStyle.Flat
        BtnColorPicker.Location = New Point(387, 23)
        BtnColorPicker.Name = "BtnColorPicker"
        BtnColorPicker.Size = New Size(29, 28)
        BtnColorPicker.TabIndex = 117
        BtnColorPicker.UseVisualStyleBackColor = False
        ' 
        ' btnSelectImage
        ' 
        btnSelectImage.BackColor = Color.DimGray
        btnSelectImage.FlatAppearance.BorderColor = Color.Black
        btnSelectImage.FlatStyle = FlatStyle.Flat
        btnSelectImage.ForeColor = SystemColors.ButtonFace
        btnSelectImage.Location = New Point(242, 92)
        btnSelectImage.Name = "btnSelectImage"
        btnSelectImage.Size = New Size(174, 25)
        btnSelectImage.TabIndex = 120
        btnSelectImage.Text = "Select"
        btnSelectImage.UseVisualStyleBackColor = False
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Font = New Font("Segoe UI", 11F)
        Label3.ForeColor = SystemColors.ButtonFace
        Label3.Location = New Point(8, 95)
        Label3.Name = "Label3"
        Label3.Size = New Size(134, 20)
        Label3.TabIndex = 119
        Label3.Text = "Background image"
        ' 
        ' TextBlockComboBox
        ' 
        TextBlockComboBox.BackColor = Color.DimGray
        TextBlockComboBox.ForeColor = SystemColors.ButtonFace
        TextBlockComboBox.FormattingEnabled = True
        TextBlockComboBox.Location = New Point(272, 53)
        TextBlockComboBox.Name = "TextBlockComboBox"
        TextBlockComboBox.Size = New Size(144, 23)
        TextBlockComboBox.TabIndex = 123
        ' 
        ' Label_vMix
        ' 
        Label_vMix.AutoSize = True
        Label_vMix.Font = New Font("Segoe UI", 11F)
        Label_vMix.ForeColor = SystemColors.ButtonFace
        Label_vMix.Location = New Point(11, 23)
        Label_vMix.Name = "Label_vMix"
        Label_vMix.Size = New Size(99, 20)
        Label_vMix.TabIndex = 127
        Label_vMix.Text = "Send to vMix "
        ' 
        ' UC_Togglelabel_vMixEnable
        ' 
        UC_Togglelabel_vMixEnable.Checked = False
        UC_Togglelabel_vMixEnable.Location = New Point(380, 21)
        UC_Togglelabel_vMixEnable.Name = "UC_Togglelabel_vMixEnable"
        UC_Togglelabel_vMixEnable.Size = New Size(36, 22)
        UC_Togglelabel_vMixEnable.TabIndex = 126
        ' 
        ' Label_mmss
        ' 
        Label_mmss.AutoSize = True
        Label_mmss.Font = New Font("Segoe UI", 11F)
        Label_mmss.ForeColor = SystemColors.ButtonFace
        Label_mmss.Location = New Point(8, 89)
        Label_mmss.Name = "Label_mmss"
        Label_mmss.Size = New Size(181, 20)
        Label_mmss.TabIndex = 125
        Label_mmss.Text = "Only minutes and seconds"
        ' 
        ' UC_Togglelabel_vMixmmss
        ' 
        UC_Togglelabel_vMixmmss.Checked = False
        UC_Togglelabel_vMixmmss.Location = New Point(380, 88)
        UC_Togglelabel_vMixmmss.Name = "UC_Togglelabel_vMixmmss"
        UC_Togglelabel_vMixmmss.Size = New Size(36, 22)
        UC_Togglelabel_vMixmmss.TabIndex = 124
        ' 
        ' UC_Togglelabel_FlashesTimer
        ' 
        UC_Togglelabel_FlashesTimer.Checked = False
        UC_Togglelabel_FlashesTimer.Location = New Point(380, 196)
        UC_Togglelabel_FlashesTimer.Name = "UC_Togglelabel_FlashesTimer"
        UC_Togglelabel_FlashesTimer.Size = New Size(36, 22)
        UC_Togglelabel_FlashesTimer.TabIndex = 131
        ' 
        ' Label_flashes
        ' 
        Label_flashes.AutoSize = True
        Label_flashes.Font = New Font("Segoe UI", 11F)
        Label_flashes.ForeColor = SystemColors.ButtonFace
        Label_flashes.Location = New Point(8, 197)
        Label_flashes.Name = "Label_flashes"
        Label_flashes.Size = New Size(189, 20)
        Label_flashes.TabIndex = 130
        Label_flashes.Text = "Flashes when the time is up"
        ' 
        ' Label_centre
        ' 
        Label_centre.AutoSize = True
        Label_centre.Font = New Font("Segoe UI", 11F)
        Label_centre.ForeColor = SystemColors.ButtonFace
        Label_centre.Location = New Point(8, 162)
        Label_centre.Name = "Label_centre"
        Label_centre.Size = New Size(146, 20)
        Label_centre.TabIndex = 129
        Label_centre.Text = "Align timer to centre"
        ' 
        ' UC_Togglelabel_TimerCentre
        ' 
        UC_Togglelabel_TimerCentre.Checked = False
        UC_Togglelabel_TimerCentre.Location = New Point(380, 162)
        UC_Togglelabel_TimerCentre.Name = "UC_Togglelabel_TimerCentre"
        UC_Togglelabel_TimerCentre.Size = New Size(36, 22)
        UC_Togglelabel_TimerCentre.TabIndex = 128
        ' 
        ' GroupBoxTimerSettings
        ' 
        GroupBoxTimerSettings.Controls.Add(btnClearImage)
        GroupBoxTimerSettings.Controls.Add(btnPictureBoxColor)
        GroupBoxTimerSettings.Controls.Add(Label11)
        GroupBoxTimerSettings.Controls.Add(TextBox_background_refresh)
        GroupBoxTimerSettings.Controls.Add(UC_Togglelabel_background_frissites)
        GroupBoxTimerSettings.Controls.Add(Label10)
        GroupBoxTimerSettings.Controls.Add(TextBoxTimerSpeed)
        GroupBoxTimerSettings.Controls.Add(Label5)
        GroupBoxTimerSettings.Controls.Add(LabelSpeed)
        GroupBoxTimerSettings.Controls.Add(cmbFontFamily)
        GroupBoxTimerSettings.Controls.Add(numFontSize)
        GroupBoxTimerSettings.Controls.Add(Label2)
        GroupBoxTimerSettings.Controls.Add(Label_centre)
        GroupBoxTimerSettings.Controls.Add(UC_Togglelabel_FlashesTimer)
        GroupBoxTimerSettings.Controls.Add(UC_Togglelabel_TimerCentre)
        GroupBoxTimerSettings.Controls.Add(BtnColorPicker)
        GroupBoxTimerSettings.Controls.Add(Label1)
        GroupBoxTimerSettings.Controls.Add(Label3)
        GroupBoxTimerSettings.Controls.Add(btnSelectImage)
        GroupBoxTimerSettings.Controls.Add(Label_flashes)
        GroupBoxTimerSettings.ForeColor = SystemColors.ButtonFace
        GroupBoxTimerSettings.Location = New Point(13, 41)
        GroupBoxTimerSettings.Name = "GroupBoxTimerSettings"
        GroupBoxTimerSettings.Size = New Size(427, 268)
        GroupBoxTimerSettings.TabIndex = 133
        GroupBoxTimerSettings.TabStop = False
        GroupBoxTimerSettings.Text = " Timer "
        ' 
        ' btnClearImage
        ' 
        btnClearImage.BackColor = Color.DimGray
        btnClearImage.FlatAppearance.BorderColor = Color.Black
        btnClearImage.FlatStyle = FlatStyle.Flat
        btnClearImage.ForeColor = SystemColors.ButtonFace
        btnClearImage.Location = New Point(186, 92)
        btnClearImage.Name = "btnClearImage"
        btnClearImage.Size = New Size(50, 25)
        btnClearImage.TabIndex = 141
        btnClearImage.Text = "Clear"
        btnClearImage.UseVisualStyleBackColor = False
        ' 
        ' btnPictureBoxColor
        ' 
        btnPictureBoxColor.BackColor = Color.Black
        btnPictureBoxColor.FlatStyle = FlatStyle.Flat
        btnPictureBoxColor.Location = New Point(244, 65)
        btnPictureBoxColor.Name = "btnPictureBoxColor"
        btnPictureBoxColor.Size = New Size(171, 20)
        btnPictureBoxColor.TabIndex = 140
        btnPictureBoxColor.UseVisualStyleBackColor = False
        ' 
        ' Label11
        ' 
        Label11.AutoSize = True
        Label11.Font = New Font("Segoe UI", 11F)
        Label11.ForeColor = SystemColors.ButtonFace
        Label11.Location = New Point(8, 66)
        Label11.Name = "Label11"
        Label11.Size = New Size(126, 20)
        Label11.TabIndex = 139
        Label11.Text = "Background color"
        ' 
        ' TextBox_background_refresh
        ' 
        TextBox_background_refresh.BackColor = Color.Gray
        TextBox_background_refresh.BorderStyle = BorderStyle.None
        TextBox_background_refresh.Font = New Font("Segoe UI", 11F)
        TextBox_background_refresh.ForeColor = SystemColors.ButtonFace
        TextBox_background_refresh.Location = New Point(247, 129)
        TextBox_background_refresh.Multiline = True
        TextBox_background_refresh.Name = "TextBox_background_refresh"
        TextBox_background_refresh.Size = New Size(45, 22)
        TextBox_background_refresh.TabIndex = 138
        TextBox_background_refresh.Text = "1000"
        TextBox_background_refresh.TextAlign = HorizontalAlignment.Center
        ' 
        ' UC_Togglelabel_background_frissites
        ' 
        UC_Togglelabel_background_frissites.Checked = False
        UC_Togglelabel_background_frissites.Location = New Point(381, 128)
        UC_Togglelabel_background_frissites.Name = "UC_Togglelabel_background_frissites"
        UC_Togglelabel_background_frissites.Size = New Size(36, 22)
        UC_Togglelabel_background_frissites.TabIndex = 137
        ' 
        ' Label10
        ' 
        Label10.AutoSize = True
        Label10.Font = New Font("Segoe UI", 11F)
        Label10.ForeColor = SystemColors.ButtonFace
        Label10.Location = New Point(8, 129)
        Label10.Name = "Label10"
        Label10.Size = New Size(370, 20)
        Label10.TabIndex = 136
        Label10.Text = "Background image refresh in every              millisecond"
        ' 
        ' TextBoxTimerSpeed
        ' 
        TextBoxTimerSpeed.BackColor = Color.Gray
        TextBoxTimerSpeed.BorderStyle = BorderStyle.None
        TextBoxTimerSpeed.Font = New Font("Segoe UI", 11F)
        TextBoxTimerSpeed.ForeColor = SystemColors.ButtonFace
        TextBoxTimerSpeed.Location = New Point(366, 232)
        TextBoxTimerSpeed.Multiline = True
        TextBoxTimerSpeed.Name = "TextBoxTimerSpeed"
        TextBoxTimerSpeed.Size = New Size(50, 22)
        TextBoxTimerSpeed.TabIndex = 135
        TextBoxTimerSpeed.Text = "100.0"
        TextBoxTimerSpeed.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Font = New Font("Segoe UI", 11F)
        Label5.ForeColor = SystemColors.ButtonFace
        Label5.Location = New Point(395, 230)
        Label5.Name = "Label5"
        Label5.Size = New Size(0, 20)
        Label5.TabIndex = 134
        ' 
        ' LabelSpeed
        ' 
        LabelSpeed.AutoSize = True
        LabelSpeed.Font = New Font("Segoe UI", 11F)
        LabelSpeed.ForeColor = SystemColors.ButtonFace
        LabelSpeed.Location = New Point(8, 232)
        LabelSpeed.Name = "LabelSpeed"
        LabelSpeed.Size = New Size(263, 20)
        LabelSpeed.TabIndex = 133
        LabelSpeed.Text = "Speed of the timer and stopwatch (%):"
        ' 
        ' GroupBoxvMixSettings
        ' 
        GroupBoxvMixSettings.Controls.Add(Labelgtzip)
        GroupBoxvMixSettings.Controls.Add(LabelGtzipPath)
        GroupBoxvMixSettings.Controls.Add(TextBlockComboBox)
        GroupBoxvMixSettings.Controls.Add(Label_vMix)
        GroupBoxvMixSettings.Controls.Add(UC_Togglelabel_vMixmmss)
        GroupBoxvMixSettings.Controls.Add(UC_Togglelabel_vMixEnable)
        GroupBoxvMixSettings.Controls.Add(Label_mmss)
        GroupBoxvMixSettings.ForeColor = SystemColors.ButtonFace
        GroupBoxvMixSettings.Location = New Point(13, 327)
        GroupBoxvMixSettings.Name = "GroupBoxvMixSettings"
        GroupBoxvMixSettings.Size = New Size(427, 124)
        GroupBoxvMixSettings.TabIndex = 134
        GroupBoxvMixSettings.TabStop = False
        GroupBoxvMixSettings.Text = " vMix "
        ' 
        ' Labelgtzip
        ' 
        Labelgtzip.AutoSize = True
        Labelgtzip.Font = New Font("Segoe UI", 11F)
        Labelgtzip.ForeColor = SystemColors.ButtonFace
        Labelgtzip.Location = New Point(9, 55)
        Labelgtzip.Name = "Labelgtzip"
        Labelgtzip.Size = New Size(69, 20)
        Labelgtzip.TabIndex = 129
        Labelgtzip.Text = "Gtzip file"
        ' 
        ' LabelGtzipPath
        ' 
        LabelGtzipPath.BackColor = Color.Black
        LabelGtzipPath.Font = New Font("Segoe UI", 9F)
        LabelGtzipPath.ForeColor = Color.Lime
        LabelGtzipPath.Location = New Point(80, 53)
        LabelGtzipPath.Name = "LabelGtzipPath"
        LabelGtzipPath.Size = New Size(186, 23)
        LabelGtzipPath.TabIndex = 128
        LabelGtzipPath.Text = "Click to load"
        LabelGtzipPath.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(ButtonH2RRefresh)
        GroupBox1.Controls.Add(Label9)
        GroupBox1.Controls.Add(Label6)
        GroupBox1.Controls.Add(ComboBoxH2Rprojects)
        GroupBox1.Controls.Add(ButtonH2Rszovegkuldes)
        GroupBox1.Controls.Add(ButtonH2RHide)
        GroupBox1.Controls.Add(ButtonH2RShow)
        GroupBox1.Controls.Add(ElementsCombobox)
        GroupBox1.Controls.Add(CuesCombobox)
        GroupBox1.Controls.Add(Label4)
        GroupBox1.Controls.Add(Label7)
        GroupBox1.Controls.Add(UC_Togglelabel_H2Rmmss)
        GroupBox1.Controls.Add(UC_Togglelabel_H2REnable)
        GroupBox1.Controls.Add(Label8)
        GroupBox1.ForeColor = SystemColors.ButtonFace
        GroupBox1.Location = New Point(12, 458)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(427, 240)
        GroupBox1.TabIndex = 135
        GroupBox1.TabStop = False
        GroupBox1.Text = " H2R "
        ' 
        ' ButtonH2RRefresh
        ' 
        ButtonH2RRefresh.BackColor = Color.DimGray
        ButtonH2RRefresh.FlatAppearance.BorderColor = Color.Black
        ButtonH2RRefresh.FlatStyle = FlatStyle.Flat
        ButtonH2RRefresh.ForeColor = SystemColors.ButtonFace
        ButtonH2RRefresh.Location = New Point(12, 201)
        ButtonH2RRefresh.Name = "ButtonH2RRefresh"
        ButtonH2RRefresh.Size = New Size(404, 26)
        ButtonH2RRefresh.TabIndex = 145
        ButtonH2RRefresh.Text = "Refresh projects"
        ButtonH2RRefresh.UseVisualStyleBackColor = False
        ' 
        ' Label9
        ' 
        Label9.AutoSize = True
        Label9.Font = New Font("Segoe UI", 11F)
        Label9.ForeColor = SystemColors.ButtonFace
        Label9.Location = New Point(8, 131)
        Label9.Name = "Label9"
        Label9.Size = New Size(112, 20)
        Label9.TabIndex = 144
        Label9.Text = "Display content"
        ' 
        ' Label6
        ' 
        Label6.AutoSize = True
        Label6.Font = New Font("Segoe UI", 11F)
        Label6.ForeColor = SystemColors.ButtonFace
        Label6.Location = New Point(9, 94)
        Label6.Name = "Label6"
        Label6.Size = New Size(61, 20)
        Label6.TabIndex = 143
        Label6.Text = "Content"
        ' 
        ' ComboBoxH2Rprojects
        ' 
        ComboBoxH2Rprojects.BackColor = Color.DimGray
        ComboBoxH2Rprojects.Font = New Font("Segoe UI", 9F)
        ComboBoxH2Rprojects.ForeColor = SystemColors.ButtonFace
        ComboBoxH2Rprojects.FormattingEnabled = True
        ComboBoxH2Rprojects.Location = New Point(112, 58)
        ComboBoxH2Rprojects.Name = "ComboBoxH2Rprojects"
        ComboBoxH2Rprojects.Size = New Size(304, 23)
        ComboBoxH2Rprojects.TabIndex = 142
        ' 
        ' ButtonH2Rszovegkuldes
        ' 
        ButtonH2Rszovegkuldes.BackColor = Color.DimGray
        ButtonH2Rszovegkuldes.FlatAppearance.BorderColor = Color.Black
        ButtonH2Rszovegkuldes.FlatStyle = FlatStyle.Flat
        ButtonH2Rszovegkuldes.ForeColor = SystemColors.ButtonFace
        ButtonH2Rszovegkuldes.Location = New Point(201, 131)
        ButtonH2Rszovegkuldes.Name = "ButtonH2Rszovegkuldes"
        ButtonH2Rszovegkuldes.Size = New Size(70, 23)
        ButtonH2Rszovegkuldes.TabIndex = 141
        ButtonH2Rszovegkuldes.Text = "H2R txt"
        ButtonH2Rszovegkuldes.UseVisualStyleBackColor = False
        ButtonH2Rszovegkuldes.Visible = False
        ' 
        ' ButtonH2RHide
        ' 
        ButtonH2RHide.BackColor = Color.DimGray
        ButtonH2RHide.FlatAppearance.BorderColor = Color.Black
        ButtonH2RHide.FlatStyle = FlatStyle.Flat
        ButtonH2RHide.ForeColor = SystemColors.ButtonFace
        ButtonH2RHide.Location = New Point(356, 131)
        ButtonH2RHide.Name = "ButtonH2RHide"
        ButtonH2RHide.Size = New Size(61, 23)
        ButtonH2RHide.TabIndex = 140
        ButtonH2RHide.Text = "Hide"
        ButtonH2RHide.UseVisualStyleBackColor = False
        ' 
        ' ButtonH2RShow
        ' 
        ButtonH2RShow.BackColor = Color.DimGray
        ButtonH2RShow.FlatAppearance.BorderColor = Color.Black
        ButtonH2RShow.FlatStyle = FlatStyle.Flat
        ButtonH2RShow.ForeColor = SystemColors.ButtonFace
        ButtonH2RShow.Location = New Point(280, 131)
        ButtonH2RShow.Name = "ButtonH2RShow"
        ButtonH2RShow.Size = New Size(70, 23)
        ButtonH2RShow.TabIndex = 139
        ButtonH2RShow.Text = "Show"
        ButtonH2RShow.UseVisualStyleBackColor = False
        ' 
        ' ElementsCombobox
        ' 
        ElementsCombobox.BackColor = Color.DimGray
        ElementsCombobox.ForeColor = SystemColors.ButtonFace
        ElementsCombobox.FormattingEnabled = True
        ElementsCombobox.Location = New Point(263, 20)
        ElementsCombobox.Name = "ElementsCombobox"
        ElementsCombobox.Size = New Size(111, 23)
        ElementsCombobox.TabIndex = 138
        ElementsCombobox.Visible = False
        ' 
        ' CuesCombobox
        ' 
        CuesCombobox.BackColor = Color.DimGray
        CuesCombobox.Font = New Font("Segoe UI", 9F)
        CuesCombobox.ForeColor = SystemColors.ButtonFace
        CuesCombobox.FormattingEnabled = True
        CuesCombobox.Location = New Point(112, 94)
        CuesCombobox.Name = "CuesCombobox"
        CuesCombobox.Size = New Size(304, 23)
        CuesCombobox.TabIndex = 137
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Font = New Font("Segoe UI", 11F)
        Label4.ForeColor = SystemColors.ButtonFace
        Label4.Location = New Point(9, 60)
        Label4.Name = "Label4"
        Label4.Size = New Size(96, 20)
        Label4.TabIndex = 129
        Label4.Text = "Project name"
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Font = New Font("Segoe UI", 11F)
        Label7.ForeColor = SystemColors.ButtonFace
        Label7.Location = New Point(9, 23)
        Label7.Name = "Label7"
        Label7.Size = New Size(96, 20)
        Label7.TabIndex = 127
        Label7.Text = "Send to H2R "
        ' 
        ' UC_Togglelabel_H2Rmmss
        ' 
        UC_Togglelabel_H2Rmmss.Checked = False
        UC_Togglelabel_H2Rmmss.Location = New Point(380, 167)
        UC_Togglelabel_H2Rmmss.Name = "UC_Togglelabel_H2Rmmss"
        UC_Togglelabel_H2Rmmss.Size = New Size(36, 22)
        UC_Togglelabel_H2Rmmss.TabIndex = 124
        ' 
        ' UC_Togglelabel_H2REnable
        ' 
        UC_Togglelabel_H2REnable.Checked = False
        UC_Togglelabel_H2REnable.Location = New Point(380, 21)
        UC_Togglelabel_H2REnable.Name = "UC_Togglelabel_H2REnable"
        UC_Togglelabel_H2REnable.Size = New Size(36, 22)
        UC_Togglelabel_H2REnable.TabIndex = 126
        ' 
        ' Label8
        ' 
        Label8.AutoSize = True
        Label8.Font = New Font("Segoe UI", 11F)
        Label8.ForeColor = SystemColors.ButtonFace
        Label8.Location = New Point(8, 168)
        Label8.Name = "Label8"
        Label8.Size = New Size(181, 20)
        Label8.TabIndex = 125
        Label8.Text = "Only minutes and seconds"
        ' 
        ' Timer_Settings
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(50), CByte(50), CByte(50))
        ClientSize = New Size(454, 710)
        Controls.Add(GroupBox1)
        Controls.Add(GroupBoxvMixSettings)
        Controls.Add(GroupBoxTimerSettings)
        FormBorderStyle = FormBorderStyle.None
        Name = "Timer_Settings"
        Text = "Timer_Settings"
        CType(numFontSize, ComponentModel.ISupportInitialize).EndInit()
        GroupBoxTimerSettings.ResumeLayout(False)
        GroupBoxTimerSettings.PerformLayout()
        GroupBoxvMixSettings.ResumeLayout(False)
        GroupBoxvMixSettings.PerformLayout()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        ResumeLayout(False)
    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents numFontSize As NumericUpDown
    Friend WithEvents cmbFontFamily As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents BtnColorPicker As Button
    Friend WithEvents btnSelectImage As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBlockComboBox As ComboBox
    Friend WithEvents Label_vMix As Label
    Friend WithEvents UC_Togglelabel_vMixEnable As UC_Togglelabel
    Friend WithEvents Label_mmss As Label
    Friend WithEvents UC_Togglelabel_vMixmmss As UC_Togglelabel
    Friend WithEvents UC_Togglelabel_FlashesTimer As UC_Togglelabel
    Friend WithEvents Label_flashes As Label
    Friend WithEvents Label_centre As Label
    Friend WithEvents UC_Togglelabel_TimerCentre As UC_Togglelabel
    Friend WithEvents GroupBoxTimerSettings As GroupBox
    Friend WithEvents GroupBoxvMixSettings As GroupBox
    Friend WithEvents LabelGtzipPath As Label
    Friend WithEvents Labelgtzip As Label
    Friend WithEvents LabelSpeed As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents TextBoxTimerSpeed As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents UC_Togglelabel_H2Rmmss As UC_Togglelabel
    Friend WithEvents UC_Togglelabel_H2REnable As UC_Togglelabel
    Friend WithEvents Label8 As Label
    Friend WithEvents ElementsCombobox As ComboBox
    Friend WithEvents CuesCombobox As ComboBox
    Friend WithEvents ButtonH2Rszovegkuldes As Button
    Friend WithEvents ButtonH2RHide As Button
    Friend WithEvents ButtonH2RShow As Button
    Friend WithEvents ComboBoxH2Rprojects As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents ButtonH2RRefresh As Button
    Friend WithEvents TextBox_background_refresh As TextBox
    Friend WithEvents UC_Togglelabel_background_frissites As UC_Togglelabel
    Friend WithEvents Label10 As Label
    Friend WithEvents btnPictureBoxColor As Button
    Friend WithEvents Label11 As Label
    Friend WithEvents btnClearImage As Button
End Class
End Namespace
