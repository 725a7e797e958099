Namespace ReFlash
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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
        Me.Bfile = New System.Windows.Forms.Button()
        Me.Bstart = New System.Windows.Forms.Button()
        Me.Bconnect = New System.Windows.Forms.Button()
        Me.TBstatus = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TBport = New System.Windows.Forms.TextBox()
        Me.TBfile = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.CB1 = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Bfile
        '
        Me.Bfile.Location = New System.Drawing.Point(12, 80)
        Me.Bfile.Name = "Bfile"
        Me.Bfile.Size = New System.Drawing.Size(75, 23)
        Me.Bfile.TabIndex = 7
        Me.Bfile.Text = "Hex File"
        Me.Bfile.UseVisualStyleBackColor = True
        '
        'Bstart
        '
        Me.Bstart.Location = New System.Drawing.Point(12, 171)
        Me.Bstart.Name = "Bstart"
        Me.Bstart.Size = New System.Drawing.Size(75, 23)
        Me.Bstart.TabIndex = 10
        Me.Bstart.Text = "Start"
        Me.Bstart.UseVisualStyleBackColor = True
        '
        'Bconnect
        '
        Me.Bconnect.Location = New System.Drawing.Point(12, 35)
        Me.Bconnect.Name = "Bconnect"
        Me.Bconnect.Size = New System.Drawing.Size(75, 23)
        Me.Bconnect.TabIndex = 22
        Me.Bconnect.Text = "Select Port"
        Me.Bconnect.UseVisualStyleBackColor = True
        '
        'TBstatus
        '
        Me.TBstatus.Location = New System.Drawing.Point(192, 178)
        Me.TBstatus.Name = "TBstatus"
        Me.TBstatus.Size = New System.Drawing.Size(230, 20)
        Me.TBstatus.TabIndex = 23
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(146, 181)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Status:"
        '
        'TBport
        '
        Me.TBport.Location = New System.Drawing.Point(135, 38)
        Me.TBport.Name = "TBport"
        Me.TBport.Size = New System.Drawing.Size(287, 20)
        Me.TBport.TabIndex = 25
        '
        'TBfile
        '
        Me.TBfile.Location = New System.Drawing.Point(135, 83)
        Me.TBfile.Name = "TBfile"
        Me.TBfile.Size = New System.Drawing.Size(287, 20)
        Me.TBfile.TabIndex = 26
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 125)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(197, 23)
        Me.Button1.TabIndex = 27
        Me.Button1.Text = "Send Receiver ReFlash Command"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CB1
        '
        Me.CB1.AutoSize = True
        Me.CB1.Location = New System.Drawing.Point(341, 131)
        Me.CB1.Name = "CB1"
        Me.CB1.Size = New System.Drawing.Size(69, 17)
        Me.CB1.TabIndex = 28
        Me.CB1.Text = "Add EOL"
        Me.CB1.UseVisualStyleBackColor = True
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 228)
        Me.Controls.Add(Me.CB1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TBfile)
        Me.Controls.Add(Me.TBport)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TBstatus)
        Me.Controls.Add(Me.Bconnect)
        Me.Controls.Add(Me.Bstart)
        Me.Controls.Add(Me.Bfile)
        Me.Name = "FormMain"
        Me.Text = "Flash Reprogram Utility"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Bfile As System.Windows.Forms.Button
    Friend WithEvents Bstart As System.Windows.Forms.Button
    Friend WithEvents Bconnect As System.Windows.Forms.Button
    Friend WithEvents TBstatus As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TBport As System.Windows.Forms.TextBox
    Friend WithEvents TBfile As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CB1 As System.Windows.Forms.CheckBox

End Class
End Namespace
