Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents sysTray As System.Windows.Forms.NotifyIcon
    Friend WithEvents tmrPackagePoll As System.Windows.Forms.Timer
    Friend WithEvents tmrUserTNPoll As System.Windows.Forms.Timer
    Friend WithEvents tmrCommunal As System.Windows.Forms.Timer
    Friend WithEvents txtIniCapture As System.Windows.Forms.TextBox
    Friend WithEvents txtFinCapture As System.Windows.Forms.TextBox
    Friend WithEvents txtUpdateCapture As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents sysScanTray As System.Windows.Forms.NotifyIcon
    Friend WithEvents splashTimer As System.Windows.Forms.Timer
    Friend WithEvents txtAlert As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.sysTray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.tmrPackagePoll = New System.Windows.Forms.Timer(Me.components)
        Me.tmrUserTNPoll = New System.Windows.Forms.Timer(Me.components)
        Me.tmrCommunal = New System.Windows.Forms.Timer(Me.components)
        Me.txtAlert = New System.Windows.Forms.TextBox()
        Me.txtIniCapture = New System.Windows.Forms.TextBox()
        Me.txtFinCapture = New System.Windows.Forms.TextBox()
        Me.txtUpdateCapture = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.sysScanTray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.splashTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sysTray
        '
        Me.sysTray.Text = "NotifyIcon1"
        Me.sysTray.Visible = True
        '
        'tmrPackagePoll
        '
        Me.tmrPackagePoll.Interval = 60000
        '
        'tmrUserTNPoll
        '
        Me.tmrUserTNPoll.Interval = 60000
        '
        'txtAlert
        '
        Me.txtAlert.Location = New System.Drawing.Point(12, 241)
        Me.txtAlert.Name = "txtAlert"
        Me.txtAlert.Size = New System.Drawing.Size(100, 20)
        Me.txtAlert.TabIndex = 2
        '
        'txtIniCapture
        '
        Me.txtIniCapture.Location = New System.Drawing.Point(118, 241)
        Me.txtIniCapture.Name = "txtIniCapture"
        Me.txtIniCapture.Size = New System.Drawing.Size(100, 20)
        Me.txtIniCapture.TabIndex = 3
        '
        'txtFinCapture
        '
        Me.txtFinCapture.Location = New System.Drawing.Point(224, 241)
        Me.txtFinCapture.Name = "txtFinCapture"
        Me.txtFinCapture.Size = New System.Drawing.Size(100, 20)
        Me.txtFinCapture.TabIndex = 4
        '
        'txtUpdateCapture
        '
        Me.txtUpdateCapture.Location = New System.Drawing.Point(330, 241)
        Me.txtUpdateCapture.Name = "txtUpdateCapture"
        Me.txtUpdateCapture.Size = New System.Drawing.Size(100, 20)
        Me.txtUpdateCapture.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(63, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(203, 28)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Thank you for using Trace GaltaTec."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(20, 109)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(8, 178)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(0, 13)
        Me.lblVersion.TabIndex = 9
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdOK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.Color.White
        Me.cmdOK.Location = New System.Drawing.Point(373, 154)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        Me.cmdOK.Visible = False
        '
        'sysScanTray
        '
        Me.sysScanTray.Text = "NotifyIcon1"
        Me.sysScanTray.Visible = True
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(473, 191)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtUpdateCapture)
        Me.Controls.Add(Me.txtFinCapture)
        Me.Controls.Add(Me.txtIniCapture)
        Me.Controls.Add(Me.txtAlert)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Opacity = 0.1R
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " "
        Me.TransparencyKey = System.Drawing.Color.Red
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
