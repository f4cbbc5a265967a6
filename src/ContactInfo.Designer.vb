<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ContactInfo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ContactInfo))
        Me.cmd_cancel = New System.Windows.Forms.Button()
        Me.cmd_add = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.dat_email = New System.Windows.Forms.TextBox()
        Me.dat_last = New System.Windows.Forms.TextBox()
        Me.dat_first = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmd_cancel
        '
        Me.cmd_cancel.Location = New System.Drawing.Point(8, 112)
        Me.cmd_cancel.Name = "cmd_cancel"
        Me.cmd_cancel.Size = New System.Drawing.Size(144, 23)
        Me.cmd_cancel.TabIndex = 1
        Me.cmd_cancel.Text = "Ca&ncel"
        Me.cmd_cancel.UseVisualStyleBackColor = True
        '
        'cmd_add
        '
        Me.cmd_add.Location = New System.Drawing.Point(156, 112)
        Me.cmd_add.Name = "cmd_add"
        Me.cmd_add.Size = New System.Drawing.Size(128, 23)
        Me.cmd_add.TabIndex = 2
        Me.cmd_add.Text = "&Add Me"
        Me.cmd_add.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.dat_email)
        Me.GroupBox1.Controls.Add(Me.dat_last)
        Me.GroupBox1.Controls.Add(Me.dat_first)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(276, 100)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'dat_email
        '
        Me.dat_email.Location = New System.Drawing.Point(92, 68)
        Me.dat_email.Name = "dat_email"
        Me.dat_email.Size = New System.Drawing.Size(168, 20)
        Me.dat_email.TabIndex = 3
        '
        'dat_last
        '
        Me.dat_last.Location = New System.Drawing.Point(92, 44)
        Me.dat_last.Name = "dat_last"
        Me.dat_last.Size = New System.Drawing.Size(168, 20)
        Me.dat_last.TabIndex = 2
        '
        'dat_first
        '
        Me.dat_first.Location = New System.Drawing.Point(92, 20)
        Me.dat_first.Name = "dat_first"
        Me.dat_first.Size = New System.Drawing.Size(168, 20)
        Me.dat_first.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Email Address:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Last Name:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "First Name:"
        '
        'ContactInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 155)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmd_add)
        Me.Controls.Add(Me.cmd_cancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ContactInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Contact Information..."
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmd_cancel As Button
    Friend WithEvents cmd_add As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents dat_email As TextBox
    Friend WithEvents dat_last As TextBox
    Friend WithEvents dat_first As TextBox
    Friend WithEvents Label3 As Label
End Class
