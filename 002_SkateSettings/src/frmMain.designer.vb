Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtProxyPWD As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyPWD As System.Windows.Forms.Label
    Friend WithEvents txtProxyUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyUserName As System.Windows.Forms.Label
    Friend WithEvents txtProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyServer As System.Windows.Forms.Label
    Friend WithEvents chkBypassProxy As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents frmeCommunal As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTimeout As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDefaultURL As System.Windows.Forms.TextBox
    Friend WithEvents cmdDeleteProfiles As System.Windows.Forms.Button
    Friend WithEvents chkCommunal As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtProxyPWD = New System.Windows.Forms.TextBox
        Me.lblProxyPWD = New System.Windows.Forms.Label
        Me.txtProxyUserName = New System.Windows.Forms.TextBox
        Me.lblProxyUserName = New System.Windows.Forms.Label
        Me.txtProxyServer = New System.Windows.Forms.TextBox
        Me.lblProxyServer = New System.Windows.Forms.Label
        Me.chkBypassProxy = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.frmeCommunal = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtTimeout = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkCommunal = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtDefaultURL = New System.Windows.Forms.TextBox
        Me.cmdDeleteProfiles = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.frmeCommunal.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(456, 400)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 23)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Close"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(376, 400)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 23)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "Apply"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtProxyPWD)
        Me.GroupBox1.Controls.Add(Me.lblProxyPWD)
        Me.GroupBox1.Controls.Add(Me.txtProxyUserName)
        Me.GroupBox1.Controls.Add(Me.lblProxyUserName)
        Me.GroupBox1.Controls.Add(Me.txtProxyServer)
        Me.GroupBox1.Controls.Add(Me.lblProxyServer)
        Me.GroupBox1.Controls.Add(Me.chkBypassProxy)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 20)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(520, 208)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Proxy Settings"
        '
        'txtProxyPWD
        '
        Me.txtProxyPWD.Location = New System.Drawing.Point(88, 172)
        Me.txtProxyPWD.Name = "txtProxyPWD"
        Me.txtProxyPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyPWD.Size = New System.Drawing.Size(124, 20)
        Me.txtProxyPWD.TabIndex = 7
        '
        'lblProxyPWD
        '
        Me.lblProxyPWD.AutoSize = True
        Me.lblProxyPWD.Location = New System.Drawing.Point(24, 176)
        Me.lblProxyPWD.Name = "lblProxyPWD"
        Me.lblProxyPWD.Size = New System.Drawing.Size(53, 13)
        Me.lblProxyPWD.TabIndex = 6
        Me.lblProxyPWD.Text = "Password"
        Me.lblProxyPWD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProxyUserName
        '
        Me.txtProxyUserName.Location = New System.Drawing.Point(88, 144)
        Me.txtProxyUserName.Name = "txtProxyUserName"
        Me.txtProxyUserName.Size = New System.Drawing.Size(124, 20)
        Me.txtProxyUserName.TabIndex = 5
        '
        'lblProxyUserName
        '
        Me.lblProxyUserName.AutoSize = True
        Me.lblProxyUserName.Location = New System.Drawing.Point(20, 148)
        Me.lblProxyUserName.Name = "lblProxyUserName"
        Me.lblProxyUserName.Size = New System.Drawing.Size(60, 13)
        Me.lblProxyUserName.TabIndex = 4
        Me.lblProxyUserName.Text = "User Name"
        Me.lblProxyUserName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProxyServer
        '
        Me.txtProxyServer.Location = New System.Drawing.Point(88, 116)
        Me.txtProxyServer.Name = "txtProxyServer"
        Me.txtProxyServer.Size = New System.Drawing.Size(420, 20)
        Me.txtProxyServer.TabIndex = 3
        '
        'lblProxyServer
        '
        Me.lblProxyServer.AutoSize = True
        Me.lblProxyServer.Location = New System.Drawing.Point(16, 120)
        Me.lblProxyServer.Name = "lblProxyServer"
        Me.lblProxyServer.Size = New System.Drawing.Size(67, 13)
        Me.lblProxyServer.TabIndex = 2
        Me.lblProxyServer.Text = "Proxy Server"
        Me.lblProxyServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkBypassProxy
        '
        Me.chkBypassProxy.Location = New System.Drawing.Point(16, 84)
        Me.chkBypassProxy.Name = "chkBypassProxy"
        Me.chkBypassProxy.Size = New System.Drawing.Size(316, 24)
        Me.chkBypassProxy.TabIndex = 1
        Me.chkBypassProxy.Text = "Use no proxy settings for connections from this machine."
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(492, 56)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'frmeCommunal
        '
        Me.frmeCommunal.Controls.Add(Me.Label3)
        Me.frmeCommunal.Controls.Add(Me.txtTimeout)
        Me.frmeCommunal.Controls.Add(Me.Label2)
        Me.frmeCommunal.Controls.Add(Me.chkCommunal)
        Me.frmeCommunal.Location = New System.Drawing.Point(12, 296)
        Me.frmeCommunal.Name = "frmeCommunal"
        Me.frmeCommunal.Size = New System.Drawing.Size(516, 88)
        Me.frmeCommunal.TabIndex = 6
        Me.frmeCommunal.TabStop = False
        Me.frmeCommunal.Text = "Communal Mode"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(160, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(132, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "minutes since last capture."
        '
        'txtTimeout
        '
        Me.txtTimeout.Location = New System.Drawing.Point(104, 52)
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Size = New System.Drawing.Size(52, 20)
        Me.txtTimeout.TabIndex = 2
        Me.txtTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Log user out after"
        '
        'chkCommunal
        '
        Me.chkCommunal.Location = New System.Drawing.Point(16, 24)
        Me.chkCommunal.Name = "chkCommunal"
        Me.chkCommunal.Size = New System.Drawing.Size(192, 24)
        Me.chkCommunal.TabIndex = 0
        Me.chkCommunal.Text = "Run GaltaTec in Communal Mode"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 259)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Activation URL"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDefaultURL
        '
        Me.txtDefaultURL.Location = New System.Drawing.Point(100, 256)
        Me.txtDefaultURL.Name = "txtDefaultURL"
        Me.txtDefaultURL.Size = New System.Drawing.Size(420, 20)
        Me.txtDefaultURL.TabIndex = 8
        '
        'cmdDeleteProfiles
        '
        Me.cmdDeleteProfiles.Location = New System.Drawing.Point(12, 400)
        Me.cmdDeleteProfiles.Name = "cmdDeleteProfiles"
        Me.cmdDeleteProfiles.Size = New System.Drawing.Size(156, 23)
        Me.cmdDeleteProfiles.TabIndex = 9
        Me.cmdDeleteProfiles.Text = "Delete GaltaTec User Profiles"
        '
        'frmMain
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(538, 436)
        Me.Controls.Add(Me.cmdDeleteProfiles)
        Me.Controls.Add(Me.txtDefaultURL)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.frmeCommunal)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.Text = "GaltaTec Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.frmeCommunal.ResumeLayout(False)
        Me.frmeCommunal.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
