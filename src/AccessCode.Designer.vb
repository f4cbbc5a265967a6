<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AccessCode
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.cmd_cancel = New System.Windows.Forms.Button()
        Me.cmd_submit = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.dat_code = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmd_cancel
        '
        Me.cmd_cancel.Location = New System.Drawing.Point(8, 64)
        Me.cmd_cancel.Name = "cmd_cancel"
        Me.cmd_cancel.Size = New System.Drawing.Size(144, 23)
        Me.cmd_cancel.TabIndex = 1
        Me.cmd_cancel.Text = "Ca&ncel"
        Me.cmd_cancel.UseVisualStyleBackColor = True
        '
        'cmd_submit
        '
        Me.cmd_submit.Location = New System.Drawing.Point(156, 64)
        Me.cmd_submit.Name = "cmd_submit"
        Me.cmd_submit.Size = New System.Drawing.Size(128, 23)
        Me.cmd_submit.TabIndex = 2
        Me.cmd_submit.Text = "&Submit"
        Me.cmd_submit.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.dat_code)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(276, 52)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'dat_code
        '
        Me.dat_code.Location = New System.Drawing.Point(92, 20)
        Me.dat_code.Name = "dat_code"
        Me.dat_code.Size = New System.Drawing.Size(168, 20)
        Me.dat_code.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Access Code:"
        '
        'AccessCode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 97)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmd_submit)
        Me.Controls.Add(Me.cmd_cancel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AccessCode"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Temporary Access Code..."
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmd_cancel As Button
    Friend WithEvents cmd_submit As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents dat_code As TextBox
    Friend WithEvents Label1 As Label
End Class
