<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StartUp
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StartUp))
        Me.cmd_continue = New System.Windows.Forms.Button()
        Me.lbl_user = New System.Windows.Forms.Label()
        Me.lbl_welcome = New System.Windows.Forms.Label()
        Me.img_flame = New System.Windows.Forms.PictureBox()
        Me.cmd_close = New System.Windows.Forms.Button()
        Me.lbl_msg = New System.Windows.Forms.Label()
        Me.cmd_join = New System.Windows.Forms.Button()
        Me.lbl_copyright = New System.Windows.Forms.Label()
        Me.CMD_CON_MEN = New System.Windows.Forms.Button()
        Me.CON_MEN = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menu_access_code = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.img_flame, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CON_MEN.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmd_continue
        '
        Me.cmd_continue.BackColor = System.Drawing.SystemColors.Control
        Me.cmd_continue.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmd_continue.Enabled = False
        Me.cmd_continue.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_continue.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmd_continue.Location = New System.Drawing.Point(336, 180)
        Me.cmd_continue.Name = "cmd_continue"
        Me.cmd_continue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmd_continue.Size = New System.Drawing.Size(148, 25)
        Me.cmd_continue.TabIndex = 2
        Me.cmd_continue.Text = "&Continue..."
        Me.cmd_continue.UseVisualStyleBackColor = False
        '
        'lbl_user
        '
        Me.lbl_user.BackColor = System.Drawing.Color.White
        Me.lbl_user.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_user.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_user.ForeColor = System.Drawing.Color.Black
        Me.lbl_user.Location = New System.Drawing.Point(180, 36)
        Me.lbl_user.Name = "lbl_user"
        Me.lbl_user.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_user.Size = New System.Drawing.Size(304, 72)
        Me.lbl_user.TabIndex = 5
        Me.lbl_user.Text = " "
        Me.lbl_user.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbl_user.UseMnemonic = False
        '
        'lbl_welcome
        '
        Me.lbl_welcome.AutoSize = True
        Me.lbl_welcome.BackColor = System.Drawing.Color.White
        Me.lbl_welcome.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_welcome.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_welcome.ForeColor = System.Drawing.Color.Black
        Me.lbl_welcome.Location = New System.Drawing.Point(16, 8)
        Me.lbl_welcome.Name = "lbl_welcome"
        Me.lbl_welcome.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_welcome.Size = New System.Drawing.Size(361, 29)
        Me.lbl_welcome.TabIndex = 6
        Me.lbl_welcome.Text = "Welcome To StationManager..."
        '
        'img_flame
        '
        Me.img_flame.Cursor = System.Windows.Forms.Cursors.Default
        Me.img_flame.Image = CType(resources.GetObject("img_flame.Image"), System.Drawing.Image)
        Me.img_flame.Location = New System.Drawing.Point(16, 32)
        Me.img_flame.Name = "img_flame"
        Me.img_flame.Size = New System.Drawing.Size(161, 173)
        Me.img_flame.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.img_flame.TabIndex = 7
        Me.img_flame.TabStop = False
        '
        'cmd_close
        '
        Me.cmd_close.BackColor = System.Drawing.SystemColors.Control
        Me.cmd_close.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmd_close.Enabled = False
        Me.cmd_close.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_close.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmd_close.Location = New System.Drawing.Point(180, 180)
        Me.cmd_close.Name = "cmd_close"
        Me.cmd_close.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmd_close.Size = New System.Drawing.Size(152, 25)
        Me.cmd_close.TabIndex = 1
        Me.cmd_close.Text = "Ca&ncel"
        Me.cmd_close.UseVisualStyleBackColor = False
        '
        'lbl_msg
        '
        Me.lbl_msg.BackColor = System.Drawing.Color.White
        Me.lbl_msg.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_msg.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_msg.ForeColor = System.Drawing.Color.Black
        Me.lbl_msg.Location = New System.Drawing.Point(180, 110)
        Me.lbl_msg.Name = "lbl_msg"
        Me.lbl_msg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_msg.Size = New System.Drawing.Size(304, 36)
        Me.lbl_msg.TabIndex = 10
        Me.lbl_msg.Text = " "
        Me.lbl_msg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmd_join
        '
        Me.cmd_join.BackColor = System.Drawing.SystemColors.Control
        Me.cmd_join.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmd_join.Enabled = False
        Me.cmd_join.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_join.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmd_join.Location = New System.Drawing.Point(180, 152)
        Me.cmd_join.Name = "cmd_join"
        Me.cmd_join.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmd_join.Size = New System.Drawing.Size(304, 25)
        Me.cmd_join.TabIndex = 0
        Me.cmd_join.Text = "&Join Our User List"
        Me.cmd_join.UseVisualStyleBackColor = False
        '
        'lbl_copyright
        '
        Me.lbl_copyright.BackColor = System.Drawing.Color.White
        Me.lbl_copyright.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_copyright.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_copyright.ForeColor = System.Drawing.Color.Black
        Me.lbl_copyright.Location = New System.Drawing.Point(16, 216)
        Me.lbl_copyright.Name = "lbl_copyright"
        Me.lbl_copyright.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_copyright.Size = New System.Drawing.Size(468, 24)
        Me.lbl_copyright.TabIndex = 12
        Me.lbl_copyright.Text = " "
        Me.lbl_copyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CMD_CON_MEN
        '
        Me.CMD_CON_MEN.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_CON_MEN.BackgroundImage = CType(resources.GetObject("CMD_CON_MEN.BackgroundImage"), System.Drawing.Image)
        Me.CMD_CON_MEN.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_CON_MEN.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_CON_MEN.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_CON_MEN.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_CON_MEN.Location = New System.Drawing.Point(464, 8)
        Me.CMD_CON_MEN.Name = "CMD_CON_MEN"
        Me.CMD_CON_MEN.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_CON_MEN.Size = New System.Drawing.Size(25, 25)
        Me.CMD_CON_MEN.TabIndex = 18
        Me.CMD_CON_MEN.TabStop = False
        Me.CMD_CON_MEN.UseVisualStyleBackColor = False
        Me.CMD_CON_MEN.Visible = False
        '
        'CON_MEN
        '
        Me.CON_MEN.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_access_code})
        Me.CON_MEN.Name = "CON_MEN"
        Me.CON_MEN.Size = New System.Drawing.Size(231, 26)
        '
        'menu_access_code
        '
        Me.menu_access_code.Name = "menu_access_code"
        Me.menu_access_code.Size = New System.Drawing.Size(230, 22)
        Me.menu_access_code.Text = "Enter Temporary Access Code"
        '
        'StartUp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(500, 260)
        Me.Controls.Add(Me.CMD_CON_MEN)
        Me.Controls.Add(Me.lbl_copyright)
        Me.Controls.Add(Me.cmd_join)
        Me.Controls.Add(Me.lbl_msg)
        Me.Controls.Add(Me.cmd_close)
        Me.Controls.Add(Me.cmd_continue)
        Me.Controls.Add(Me.lbl_user)
        Me.Controls.Add(Me.lbl_welcome)
        Me.Controls.Add(Me.img_flame)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "StartUp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "StationManager StartUp..."
        CType(Me.img_flame, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CON_MEN.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents cmd_continue As Button
    Public WithEvents lbl_user As Label
    Public WithEvents lbl_welcome As Label
    Public WithEvents img_flame As PictureBox
    Public WithEvents cmd_close As Button
    Public WithEvents lbl_msg As Label
    Public WithEvents cmd_join As Button
    Public WithEvents lbl_copyright As Label
    Public WithEvents CMD_CON_MEN As Button
    Friend WithEvents CON_MEN As ContextMenuStrip
    Friend WithEvents menu_access_code As ToolStripMenuItem
End Class
