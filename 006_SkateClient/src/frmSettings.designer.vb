<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkBypassProxy As System.Windows.Forms.CheckBox
    Friend WithEvents lblProxyServer As System.Windows.Forms.Label
    Friend WithEvents txtProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents txtProxyUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyUserName As System.Windows.Forms.Label
    Friend WithEvents txtProxyPWD As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyPWD As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkCommunal As System.Windows.Forms.CheckBox
    Friend WithEvents txtTimeout As System.Windows.Forms.TextBox
    Friend WithEvents cmdUpdateProfile As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cboScannerColors As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboScanners As System.Windows.Forms.ComboBox
    Friend WithEvents cboMinScanRes As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboDefPrintRes As System.Windows.Forms.ComboBox
    Friend WithEvents chkHidePrintDiag As System.Windows.Forms.CheckBox
    Friend WithEvents chkAppendAutoOn As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtUploadLimit As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cboCameras As System.Windows.Forms.ComboBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tpProxy As System.Windows.Forms.TabPage
    Friend WithEvents tpPrinter As System.Windows.Forms.TabPage
    Friend WithEvents tpCommunal As System.Windows.Forms.TabPage
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtCustomPrintRes As System.Windows.Forms.TextBox
    Friend WithEvents chkHomeMode As System.Windows.Forms.CheckBox
    Friend WithEvents optDuplexEnabled As System.Windows.Forms.RadioButton
    Friend WithEvents optDuplexDisabled As System.Windows.Forms.RadioButton
    Friend WithEvents optDuplexPrompt As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.txtProxyPWD = New System.Windows.Forms.TextBox()
        Me.lblProxyPWD = New System.Windows.Forms.Label()
        Me.txtProxyUserName = New System.Windows.Forms.TextBox()
        Me.lblProxyUserName = New System.Windows.Forms.Label()
        Me.txtProxyServer = New System.Windows.Forms.TextBox()
        Me.lblProxyServer = New System.Windows.Forms.Label()
        Me.chkBypassProxy = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cboDefPrintRes = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTimeout = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkCommunal = New System.Windows.Forms.CheckBox()
        Me.cmdUpdateProfile = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cboCameras = New System.Windows.Forms.ComboBox()
        Me.chkAppendAutoOn = New System.Windows.Forms.CheckBox()
        Me.chkHidePrintDiag = New System.Windows.Forms.CheckBox()
        Me.cboMinScanRes = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboScannerColors = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboScanners = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtUploadLimit = New System.Windows.Forms.TextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tpProxy = New System.Windows.Forms.TabPage()
        Me.chkHomeMode = New System.Windows.Forms.CheckBox()
        Me.tpPrinter = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optDuplexPrompt = New System.Windows.Forms.RadioButton()
        Me.optDuplexEnabled = New System.Windows.Forms.RadioButton()
        Me.optDuplexDisabled = New System.Windows.Forms.RadioButton()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtCustomPrintRes = New System.Windows.Forms.TextBox()
        Me.tpCommunal = New System.Windows.Forms.TabPage()
        Me.TabControl1.SuspendLayout()
        Me.tpProxy.SuspendLayout()
        Me.tpPrinter.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tpCommunal.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtProxyPWD
        '
        Me.txtProxyPWD.Location = New System.Drawing.Point(78, 155)
        Me.txtProxyPWD.Name = "txtProxyPWD"
        Me.txtProxyPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyPWD.Size = New System.Drawing.Size(124, 20)
        Me.txtProxyPWD.TabIndex = 7
        '
        'lblProxyPWD
        '
        Me.lblProxyPWD.AutoSize = True
        Me.lblProxyPWD.Location = New System.Drawing.Point(14, 159)
        Me.lblProxyPWD.Name = "lblProxyPWD"
        Me.lblProxyPWD.Size = New System.Drawing.Size(53, 13)
        Me.lblProxyPWD.TabIndex = 6
        Me.lblProxyPWD.Text = "Password"
        Me.lblProxyPWD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProxyUserName
        '
        Me.txtProxyUserName.Location = New System.Drawing.Point(78, 131)
        Me.txtProxyUserName.Name = "txtProxyUserName"
        Me.txtProxyUserName.Size = New System.Drawing.Size(124, 20)
        Me.txtProxyUserName.TabIndex = 5
        '
        'lblProxyUserName
        '
        Me.lblProxyUserName.AutoSize = True
        Me.lblProxyUserName.Location = New System.Drawing.Point(10, 135)
        Me.lblProxyUserName.Name = "lblProxyUserName"
        Me.lblProxyUserName.Size = New System.Drawing.Size(60, 13)
        Me.lblProxyUserName.TabIndex = 4
        Me.lblProxyUserName.Text = "User Name"
        Me.lblProxyUserName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProxyServer
        '
        Me.txtProxyServer.Location = New System.Drawing.Point(78, 107)
        Me.txtProxyServer.Name = "txtProxyServer"
        Me.txtProxyServer.Size = New System.Drawing.Size(420, 20)
        Me.txtProxyServer.TabIndex = 3
        '
        'lblProxyServer
        '
        Me.lblProxyServer.AutoSize = True
        Me.lblProxyServer.Location = New System.Drawing.Point(6, 111)
        Me.lblProxyServer.Name = "lblProxyServer"
        Me.lblProxyServer.Size = New System.Drawing.Size(67, 13)
        Me.lblProxyServer.TabIndex = 2
        Me.lblProxyServer.Text = "Proxy Server"
        Me.lblProxyServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkBypassProxy
        '
        Me.chkBypassProxy.Location = New System.Drawing.Point(6, 75)
        Me.chkBypassProxy.Name = "chkBypassProxy"
        Me.chkBypassProxy.Size = New System.Drawing.Size(316, 24)
        Me.chkBypassProxy.TabIndex = 1
        Me.chkBypassProxy.Text = "Use no proxy settings for connections from this machine."
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(492, 56)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdOK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.Color.White
        Me.cmdOK.Location = New System.Drawing.Point(451, 374)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.Color.White
        Me.cmdCancel.Location = New System.Drawing.Point(531, 374)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cboDefPrintRes
        '
        Me.cboDefPrintRes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDefPrintRes.Items.AddRange(New Object() {"Low", "Medium", "High", "Fine"})
        Me.cboDefPrintRes.Location = New System.Drawing.Point(336, 61)
        Me.cboDefPrintRes.Name = "cboDefPrintRes"
        Me.cboDefPrintRes.Size = New System.Drawing.Size(136, 21)
        Me.cboDefPrintRes.TabIndex = 7
        Me.cboDefPrintRes.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 65)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(310, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Choose default print resolution to use when  no user is logged in."
        Me.Label6.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(156, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(132, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "minutes since last capture."
        '
        'txtTimeout
        '
        Me.txtTimeout.Location = New System.Drawing.Point(103, 37)
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Size = New System.Drawing.Size(52, 20)
        Me.txtTimeout.TabIndex = 2
        Me.txtTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Log user out after"
        '
        'chkCommunal
        '
        Me.chkCommunal.Location = New System.Drawing.Point(12, 13)
        Me.chkCommunal.Name = "chkCommunal"
        Me.chkCommunal.Size = New System.Drawing.Size(526, 24)
        Me.chkCommunal.TabIndex = 0
        Me.chkCommunal.Text = "Run GaltaTec in Communal Mode   (changing this setting requires GaltaTec be restart" & _
            "ed)"
        '
        'cmdUpdateProfile
        '
        Me.cmdUpdateProfile.BackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdUpdateProfile.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdUpdateProfile.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdUpdateProfile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdUpdateProfile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdateProfile.ForeColor = System.Drawing.Color.White
        Me.cmdUpdateProfile.Location = New System.Drawing.Point(16, 374)
        Me.cmdUpdateProfile.Name = "cmdUpdateProfile"
        Me.cmdUpdateProfile.Size = New System.Drawing.Size(172, 23)
        Me.cmdUpdateProfile.TabIndex = 4
        Me.cmdUpdateProfile.Text = "Update User Profile Now"
        Me.cmdUpdateProfile.UseVisualStyleBackColor = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 18)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(209, 13)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Choose default camera for use with GaltaTec"
        '
        'cboCameras
        '
        Me.cboCameras.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCameras.Location = New System.Drawing.Point(234, 14)
        Me.cboCameras.Name = "cboCameras"
        Me.cboCameras.Size = New System.Drawing.Size(260, 21)
        Me.cboCameras.TabIndex = 12
        '
        'chkAppendAutoOn
        '
        Me.chkAppendAutoOn.AutoSize = True
        Me.chkAppendAutoOn.Location = New System.Drawing.Point(9, 299)
        Me.chkAppendAutoOn.Name = "chkAppendAutoOn"
        Me.chkAppendAutoOn.Size = New System.Drawing.Size(274, 17)
        Me.chkAppendAutoOn.TabIndex = 9
        Me.chkAppendAutoOn.Text = "Turn Append Mode on by default with new captures."
        Me.chkAppendAutoOn.UseVisualStyleBackColor = True
        '
        'chkHidePrintDiag
        '
        Me.chkHidePrintDiag.AutoSize = True
        Me.chkHidePrintDiag.Location = New System.Drawing.Point(9, 276)
        Me.chkHidePrintDiag.Name = "chkHidePrintDiag"
        Me.chkHidePrintDiag.Size = New System.Drawing.Size(375, 17)
        Me.chkHidePrintDiag.TabIndex = 8
        Me.chkHidePrintDiag.Text = "Hide print dialog when using the GaltaTec toolbar button in Internet Explorer."
        Me.chkHidePrintDiag.UseVisualStyleBackColor = True
        '
        'cboMinScanRes
        '
        Me.cboMinScanRes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMinScanRes.Items.AddRange(New Object() {"75", "100", "150", "200"})
        Me.cboMinScanRes.Location = New System.Drawing.Point(234, 97)
        Me.cboMinScanRes.Name = "cboMinScanRes"
        Me.cboMinScanRes.Size = New System.Drawing.Size(104, 21)
        Me.cboMinScanRes.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 101)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(160, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Choose minimum scan resolution"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 73)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(215, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Choose default color mode for GaltaTec scans"
        '
        'cboScannerColors
        '
        Me.cboScannerColors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScannerColors.Items.AddRange(New Object() {"Color", "Black/White"})
        Me.cboScannerColors.Location = New System.Drawing.Point(234, 69)
        Me.cboScannerColors.Name = "cboScannerColors"
        Me.cboScannerColors.Size = New System.Drawing.Size(152, 21)
        Me.cboScannerColors.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(212, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Choose default scanner for use with GaltaTec"
        '
        'cboScanners
        '
        Me.cboScanners.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScanners.Location = New System.Drawing.Point(234, 41)
        Me.cboScanners.Name = "cboScanners"
        Me.cboScanners.Size = New System.Drawing.Size(260, 21)
        Me.cboScanners.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 249)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(119, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Upload file size limit (kb)"
        '
        'txtUploadLimit
        '
        Me.txtUploadLimit.Location = New System.Drawing.Point(234, 246)
        Me.txtUploadLimit.Name = "txtUploadLimit"
        Me.txtUploadLimit.Size = New System.Drawing.Size(52, 20)
        Me.txtUploadLimit.TabIndex = 9
        Me.txtUploadLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tpProxy)
        Me.TabControl1.Controls.Add(Me.tpPrinter)
        Me.TabControl1.Controls.Add(Me.tpCommunal)
        Me.TabControl1.Location = New System.Drawing.Point(16, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(586, 356)
        Me.TabControl1.TabIndex = 10
        '
        'tpProxy
        '
        Me.tpProxy.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.tpProxy.Controls.Add(Me.chkHomeMode)
        Me.tpProxy.Controls.Add(Me.txtProxyPWD)
        Me.tpProxy.Controls.Add(Me.Label1)
        Me.tpProxy.Controls.Add(Me.lblProxyPWD)
        Me.tpProxy.Controls.Add(Me.chkBypassProxy)
        Me.tpProxy.Controls.Add(Me.txtProxyUserName)
        Me.tpProxy.Controls.Add(Me.lblProxyServer)
        Me.tpProxy.Controls.Add(Me.lblProxyUserName)
        Me.tpProxy.Controls.Add(Me.txtProxyServer)
        Me.tpProxy.Location = New System.Drawing.Point(4, 22)
        Me.tpProxy.Name = "tpProxy"
        Me.tpProxy.Padding = New System.Windows.Forms.Padding(3)
        Me.tpProxy.Size = New System.Drawing.Size(578, 330)
        Me.tpProxy.TabIndex = 0
        Me.tpProxy.Text = "Proxy Settings"
        '
        'chkHomeMode
        '
        Me.chkHomeMode.AutoSize = True
        Me.chkHomeMode.Location = New System.Drawing.Point(6, 228)
        Me.chkHomeMode.Name = "chkHomeMode"
        Me.chkHomeMode.Size = New System.Drawing.Size(134, 17)
        Me.chkHomeMode.TabIndex = 8
        Me.chkHomeMode.Text = "I'm working from home."
        Me.chkHomeMode.UseVisualStyleBackColor = True
        '
        'tpPrinter
        '
        Me.tpPrinter.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.tpPrinter.Controls.Add(Me.GroupBox1)
        Me.tpPrinter.Controls.Add(Me.Label12)
        Me.tpPrinter.Controls.Add(Me.Label11)
        Me.tpPrinter.Controls.Add(Me.txtCustomPrintRes)
        Me.tpPrinter.Controls.Add(Me.Label10)
        Me.tpPrinter.Controls.Add(Me.txtUploadLimit)
        Me.tpPrinter.Controls.Add(Me.Label8)
        Me.tpPrinter.Controls.Add(Me.Label4)
        Me.tpPrinter.Controls.Add(Me.cboCameras)
        Me.tpPrinter.Controls.Add(Me.cboScanners)
        Me.tpPrinter.Controls.Add(Me.cboScannerColors)
        Me.tpPrinter.Controls.Add(Me.Label5)
        Me.tpPrinter.Controls.Add(Me.chkAppendAutoOn)
        Me.tpPrinter.Controls.Add(Me.Label7)
        Me.tpPrinter.Controls.Add(Me.chkHidePrintDiag)
        Me.tpPrinter.Controls.Add(Me.cboMinScanRes)
        Me.tpPrinter.Location = New System.Drawing.Point(4, 22)
        Me.tpPrinter.Name = "tpPrinter"
        Me.tpPrinter.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPrinter.Size = New System.Drawing.Size(578, 330)
        Me.tpPrinter.TabIndex = 1
        Me.tpPrinter.Text = "Scanner and Printer Settings"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optDuplexPrompt)
        Me.GroupBox1.Controls.Add(Me.optDuplexEnabled)
        Me.GroupBox1.Controls.Add(Me.optDuplexDisabled)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 125)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(329, 89)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Duplex Scanning Preference"
        '
        'optDuplexPrompt
        '
        Me.optDuplexPrompt.AutoSize = True
        Me.optDuplexPrompt.Location = New System.Drawing.Point(32, 60)
        Me.optDuplexPrompt.Name = "optDuplexPrompt"
        Me.optDuplexPrompt.Size = New System.Drawing.Size(229, 17)
        Me.optDuplexPrompt.TabIndex = 17
        Me.optDuplexPrompt.Text = "Prompt for duplex preference for each scan"
        Me.optDuplexPrompt.UseVisualStyleBackColor = True
        '
        'optDuplexEnabled
        '
        Me.optDuplexEnabled.AutoSize = True
        Me.optDuplexEnabled.Location = New System.Drawing.Point(32, 39)
        Me.optDuplexEnabled.Name = "optDuplexEnabled"
        Me.optDuplexEnabled.Size = New System.Drawing.Size(231, 17)
        Me.optDuplexEnabled.TabIndex = 19
        Me.optDuplexEnabled.Text = "Scan both sides by default (duplex enabled)"
        Me.optDuplexEnabled.UseVisualStyleBackColor = True
        '
        'optDuplexDisabled
        '
        Me.optDuplexDisabled.AutoSize = True
        Me.optDuplexDisabled.Checked = True
        Me.optDuplexDisabled.Location = New System.Drawing.Point(32, 18)
        Me.optDuplexDisabled.Name = "optDuplexDisabled"
        Me.optDuplexDisabled.Size = New System.Drawing.Size(224, 17)
        Me.optDuplexDisabled.TabIndex = 18
        Me.optDuplexDisabled.TabStop = True
        Me.optDuplexDisabled.Text = "Scan one side by default (duplex disabled)"
        Me.optDuplexDisabled.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(344, 223)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(118, 13)
        Me.Label12.TabIndex = 16
        Me.Label12.Text = "(increments of 100 DPI)"
        Me.Label12.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 223)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(119, 13)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "Custom Print Resolution"
        Me.Label11.Visible = False
        '
        'txtCustomPrintRes
        '
        Me.txtCustomPrintRes.Location = New System.Drawing.Point(234, 220)
        Me.txtCustomPrintRes.Name = "txtCustomPrintRes"
        Me.txtCustomPrintRes.Size = New System.Drawing.Size(104, 20)
        Me.txtCustomPrintRes.TabIndex = 14
        Me.txtCustomPrintRes.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtCustomPrintRes.Visible = False
        '
        'tpCommunal
        '
        Me.tpCommunal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.tpCommunal.Controls.Add(Me.txtTimeout)
        Me.tpCommunal.Controls.Add(Me.cboDefPrintRes)
        Me.tpCommunal.Controls.Add(Me.chkCommunal)
        Me.tpCommunal.Controls.Add(Me.Label6)
        Me.tpCommunal.Controls.Add(Me.Label2)
        Me.tpCommunal.Controls.Add(Me.Label3)
        Me.tpCommunal.Location = New System.Drawing.Point(4, 22)
        Me.tpCommunal.Name = "tpCommunal"
        Me.tpCommunal.Size = New System.Drawing.Size(578, 330)
        Me.tpCommunal.TabIndex = 2
        Me.tpCommunal.Text = "Communal Mode"
        '
        'frmSettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(619, 408)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmdUpdateProfile)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GaltaTec Admin Settings"
        Me.TabControl1.ResumeLayout(False)
        Me.tpProxy.ResumeLayout(False)
        Me.tpProxy.PerformLayout()
        Me.tpPrinter.ResumeLayout(False)
        Me.tpPrinter.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tpCommunal.ResumeLayout(False)
        Me.tpCommunal.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
