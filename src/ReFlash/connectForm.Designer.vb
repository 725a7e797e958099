Namespace ReFlash
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class connectForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ddPort = New System.Windows.Forms.ComboBox()
        Me.RB_38400 = New System.Windows.Forms.RadioButton()
        Me.RB_9600 = New System.Windows.Forms.RadioButton()
        Me.BOK = New System.Windows.Forms.Button()
        Me.BCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ddPort
        '
        Me.ddPort.Location = New System.Drawing.Point(12, 12)
        Me.ddPort.Name = "ddPort"
        Me.ddPort.Size = New System.Drawing.Size(200, 21)
        '
        'RB_38400
        '
        Me.RB_38400.AutoSize = True
        Me.RB_38400.Checked = True
        Me.RB_38400.Location = New System.Drawing.Point(12, 45)
        Me.RB_38400.Name = "RB_38400"
        Me.RB_38400.Text = "38400"
        '
        'RB_9600
        '
        Me.RB_9600.AutoSize = True
        Me.RB_9600.Location = New System.Drawing.Point(100, 45)
        Me.RB_9600.Name = "RB_9600"
        Me.RB_9600.Text = "9600"
        '
        'BOK
        '
        Me.BOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BOK.Location = New System.Drawing.Point(12, 78)
        Me.BOK.Name = "BOK"
        Me.BOK.Text = "OK"
        '
        'BCancel
        '
        Me.BCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BCancel.Location = New System.Drawing.Point(137, 78)
        Me.BCancel.Name = "BCancel"
        Me.BCancel.Text = "Cancel"
        '
        'connectForm
        '
        Me.AcceptButton = Me.BOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BCancel
        Me.ClientSize = New System.Drawing.Size(224, 113)
        Me.Controls.Add(Me.BCancel)
        Me.Controls.Add(Me.BOK)
        Me.Controls.Add(Me.RB_9600)
        Me.Controls.Add(Me.RB_38400)
        Me.Controls.Add(Me.ddPort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "connectForm"
        Me.Text = "Select Port"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ddPort As System.Windows.Forms.ComboBox
    Friend WithEvents RB_38400 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_9600 As System.Windows.Forms.RadioButton
    Friend WithEvents BOK As System.Windows.Forms.Button
    Friend WithEvents BCancel As System.Windows.Forms.Button

End Class
End Namespace
