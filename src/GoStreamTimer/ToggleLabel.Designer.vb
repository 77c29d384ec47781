Namespace GoStreamTimer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ToggleLabel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        lblDisplay = New Label()
        SuspendLayout()
        ' 
        ' lblDisplay
        ' 
        lblDisplay.BorderStyle = BorderStyle.FixedSingle
        lblDisplay.FlatStyle = FlatStyle.Flat
        lblDisplay.Font = New Font("Webdings", 7F)
        lblDisplay.ForeColor = Color.Gray
        lblDisplay.Location = New Point(2, 2)
        lblDisplay.Name = "lblDisplay"
        lblDisplay.Size = New Size(33, 19)
        lblDisplay.TabIndex = 0
        lblDisplay.Text = "g"
        lblDisplay.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' ToggleLabel
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(50), CByte(50), CByte(50))
        Controls.Add(lblDisplay)
        Name = "ToggleLabel"
        Size = New Size(39, 25)
        ResumeLayout(False)
    End Sub

    Friend WithEvents lblDisplay As Label

End Class
End Namespace
