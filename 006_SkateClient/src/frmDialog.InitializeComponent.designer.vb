Imports Microsoft.VisualBasic.PowerPacks
Imports RenbeTra.SmartFieldPackEditor
Imports Gnostice.PDFOne

Partial Class frmDialog
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDialog))
        Dim ViewerPreferences1 As Gnostice.PDFOne.Windows.PDFViewer.ViewerPreferences = New Gnostice.PDFOne.Windows.PDFViewer.ViewerPreferences
        Dim RenderingSettings1 As Gnostice.PDFOne.RenderingSettings = New Gnostice.PDFOne.RenderingSettings
        Dim ImageSettings1 As Gnostice.PDFOne.ImageSettings = New Gnostice.PDFOne.ImageSettings
        Dim PDFRenderOptions1 As Gnostice.PDFOne.PDFRenderOptions = New Gnostice.PDFOne.PDFRenderOptions
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.tsbtnSave = New System.Windows.Forms.ToolStripButton
        Me.tsbtnSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbtnCancel = New System.Windows.Forms.ToolStripButton
        Me.tsbtnHelp = New System.Windows.Forms.ToolStripButton
        Me.tsbtnSep4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbtnLogin = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbtnTrackNo = New System.Windows.Forms.ToolStripButton
        Me.lblUser = New System.Windows.Forms.LinkLabel
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tabPatient = New System.Windows.Forms.TabPage
        Me.pnlPatient = New System.Windows.Forms.Panel
        Me.cmdChange = New System.Windows.Forms.Button
        Me.chkExportPatient = New System.Windows.Forms.CheckBox
        Me.lblPatPageRange = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblPatPayer = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdSearch = New System.Windows.Forms.Button
        Me.txtPatPageRange = New System.Windows.Forms.TextBox
        Me.txtPatLastName = New System.Windows.Forms.TextBox
        Me.dtpAdmitDate = New RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker
        Me.dtpDOB = New RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker
        Me.lblPayerReq = New System.Windows.Forms.Label
        Me.lblAdmitDateReq = New System.Windows.Forms.Label
        Me.lblInsIDReq = New System.Windows.Forms.Label
        Me.lblMRNReq = New System.Windows.Forms.Label
        Me.lblFNameReq = New System.Windows.Forms.Label
        Me.lblDOBReq = New System.Windows.Forms.Label
        Me.lblAcctNoReq = New System.Windows.Forms.Label
        Me.lblLNameReq = New System.Windows.Forms.Label
        Me.cboPatPayer = New System.Windows.Forms.ComboBox
        Me.lblComments = New System.Windows.Forms.Label
        Me.txtComments = New System.Windows.Forms.TextBox
        Me.txtPatInsID = New System.Windows.Forms.TextBox
        Me.txtPatMRN = New System.Windows.Forms.TextBox
        Me.txtPatAcctNo = New System.Windows.Forms.TextBox
        Me.txtPatFirstName = New System.Windows.Forms.TextBox
        Me.pnlPatientList = New System.Windows.Forms.Panel
        Me.patientListView = New LandaRen.GaltaTec.PatientFrameControl.PatientFrameListView
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip
        Me.tsbtnAddPatient = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbtnSavePatient = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbtnSaveAddPatient = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbtnViewPatients = New System.Windows.Forms.ToolStripButton
        Me.tsbtnSaveReusePatient = New System.Windows.Forms.ToolStripButton
        Me.tabFax = New System.Windows.Forms.TabPage
        Me.gbDestCodes = New System.Windows.Forms.GroupBox
        Me.tabFaxNumbers = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.tvFaxFavorites = New System.Windows.Forms.TreeView
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.tvDestCodes = New System.Windows.Forms.TreeView
        Me.lblFaxInstructions2 = New System.Windows.Forms.Label
        Me.txtFaxNumber = New System.Windows.Forms.TextBox
        Me.lblFaxInstructions1 = New System.Windows.Forms.Label
        Me.lblFaxNumber = New System.Windows.Forms.Label
        Me.gbCoversheet = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtToLocation = New System.Windows.Forms.TextBox
        Me.lnkCSNotes = New System.Windows.Forms.LinkLabel
        Me.cboCSNotes = New System.Windows.Forms.ComboBox
        Me.txtMessage = New System.Windows.Forms.TextBox
        Me.lblMessage = New System.Windows.Forms.Label
        Me.lblCompany = New System.Windows.Forms.Label
        Me.lblFrom = New System.Windows.Forms.Label
        Me.lblTo = New System.Windows.Forms.Label
        Me.txtCompany = New System.Windows.Forms.TextBox
        Me.txtFrom = New System.Windows.Forms.TextBox
        Me.txtTo = New System.Windows.Forms.TextBox
        Me.txtSubject = New System.Windows.Forms.TextBox
        Me.lblSubject = New System.Windows.Forms.Label
        Me.gbPages = New System.Windows.Forms.GroupBox
        Me.txtPages = New System.Windows.Forms.TextBox
        Me.lblPageRange = New System.Windows.Forms.Label
        Me.lblOr = New System.Windows.Forms.Label
        Me.chkAllPages = New System.Windows.Forms.CheckBox
        Me.chkIncludeCover = New System.Windows.Forms.CheckBox
        Me.tabNotify = New System.Windows.Forms.TabPage
        Me.lblNotifyMsg = New System.Windows.Forms.Label
        Me.txtNotifyMsg = New System.Windows.Forms.TextBox
        Me.tvNotifyList = New System.Windows.Forms.TreeView
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.dividerLine = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.msMainMenu = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCancel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSetting = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSettings = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTellUs = New System.Windows.Forms.ToolStripMenuItem
        Me.tbImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.tslblDocLabel = New System.Windows.Forms.ToolStripLabel
        Me.tstxtDocLabel = New System.Windows.Forms.ToolStripTextBox
        Me.tscboDocList = New System.Windows.Forms.ToolStripComboBox
        Me.tsbtnEditDocList = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbtnAppendMode = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tslblOf = New System.Windows.Forms.ToolStripLabel
        Me.tslblDocCount = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.tslblTotalPages = New System.Windows.Forms.ToolStripLabel
        Me.tslblDocPages = New System.Windows.Forms.ToolStripLabel
        Me.mnuMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlViewer = New System.Windows.Forms.Panel
        Me.pnlStatus = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblCaption = New System.Windows.Forms.Label
        Me.lblPage = New System.Windows.Forms.Label
        Me.pdfViewer = New Gnostice.PDFOne.Windows.PDFViewer.PDFViewer("YOUR-PDFONE-LICENSE-KEY")
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip
        Me.tsbZoomIn = New System.Windows.Forms.ToolStripButton
        Me.tsbZoomOut = New System.Windows.Forms.ToolStripButton
        Me.Panel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabPatient.SuspendLayout()
        Me.pnlPatient.SuspendLayout()
        CType(Me.dtpAdmitDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpDOB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPatientList.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.tabFax.SuspendLayout()
        Me.gbDestCodes.SuspendLayout()
        Me.tabFaxNumbers.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.gbCoversheet.SuspendLayout()
        Me.gbPages.SuspendLayout()
        Me.tabNotify.SuspendLayout()
        Me.msMainMenu.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.pnlViewer.SuspendLayout()
        Me.pnlStatus.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.ToolStrip1)
        Me.Panel1.Controls.Add(Me.lblUser)
        Me.Panel1.Controls.Add(Me.tabMain)
        Me.Panel1.Controls.Add(Me.ShapeContainer2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(397, 557)
        Me.Panel1.TabIndex = 11
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ToolStrip1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbtnSave, Me.tsbtnSep1, Me.tsbtnCancel, Me.tsbtnHelp, Me.tsbtnSep4, Me.tsbtnLogin, Me.ToolStripSeparator7, Me.tsbtnTrackNo})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolStrip1.Size = New System.Drawing.Size(397, 27)
        Me.ToolStrip1.TabIndex = 38
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbtnSave
        '
        Me.tsbtnSave.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbtnSave.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnSave.Image = CType(resources.GetObject("tsbtnSave.Image"), System.Drawing.Image)
        Me.tsbtnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsbtnSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnSave.Name = "tsbtnSave"
        Me.tsbtnSave.Size = New System.Drawing.Size(98, 24)
        Me.tsbtnSave.Text = "Send to Trace"
        Me.tsbtnSave.ToolTipText = "Send this GaltaTec to Trace"
        '
        'tsbtnSep1
        '
        Me.tsbtnSep1.Name = "tsbtnSep1"
        Me.tsbtnSep1.Size = New System.Drawing.Size(6, 27)
        '
        'tsbtnCancel
        '
        Me.tsbtnCancel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbtnCancel.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnCancel.Image = CType(resources.GetObject("tsbtnCancel.Image"), System.Drawing.Image)
        Me.tsbtnCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCancel.Name = "tsbtnCancel"
        Me.tsbtnCancel.Size = New System.Drawing.Size(66, 24)
        Me.tsbtnCancel.Text = "Discard"
        Me.tsbtnCancel.ToolTipText = "Cancel and Discard this GaltaTec"
        '
        'tsbtnHelp
        '
        Me.tsbtnHelp.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbtnHelp.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbtnHelp.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnHelp.Name = "tsbtnHelp"
        Me.tsbtnHelp.Size = New System.Drawing.Size(36, 24)
        Me.tsbtnHelp.Text = "Help"
        Me.tsbtnHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsbtnHelp.ToolTipText = "Display Online Help"
        Me.tsbtnHelp.Visible = False
        '
        'tsbtnSep4
        '
        Me.tsbtnSep4.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbtnSep4.Name = "tsbtnSep4"
        Me.tsbtnSep4.Size = New System.Drawing.Size(6, 27)
        Me.tsbtnSep4.Visible = False
        '
        'tsbtnLogin
        '
        Me.tsbtnLogin.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbtnLogin.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbtnLogin.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnLogin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnLogin.Name = "tsbtnLogin"
        Me.tsbtnLogin.Size = New System.Drawing.Size(41, 24)
        Me.tsbtnLogin.Text = "Login"
        Me.tsbtnLogin.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 27)
        '
        'tsbtnTrackNo
        '
        Me.tsbtnTrackNo.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbtnTrackNo.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnTrackNo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnTrackNo.Name = "tsbtnTrackNo"
        Me.tsbtnTrackNo.Size = New System.Drawing.Size(35, 24)
        Me.tsbtnTrackNo.Text = "TN:"
        Me.tsbtnTrackNo.ToolTipText = "Copy tracking number to clipboard."
        '
        'lblUser
        '
        Me.lblUser.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblUser.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.lblUser.Location = New System.Drawing.Point(159, 38)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(223, 16)
        Me.lblUser.TabIndex = 42
        Me.lblUser.TabStop = True
        Me.lblUser.Text = "Jane Sample"
        Me.lblUser.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ToolTip.SetToolTip(Me.lblUser, "Copy User/System Info to Clipboard")
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabPatient)
        Me.tabMain.Controls.Add(Me.tabFax)
        Me.tabMain.Controls.Add(Me.tabNotify)
        Me.tabMain.HotTrack = True
        Me.tabMain.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.tabMain.Location = New System.Drawing.Point(10, 40)
        Me.tabMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tabMain.Multiline = True
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Padding = New System.Drawing.Point(0, 0)
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(378, 505)
        Me.tabMain.TabIndex = 32
        '
        'tabPatient
        '
        Me.tabPatient.AutoScroll = True
        Me.tabPatient.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.tabPatient.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.tabPatient.Controls.Add(Me.pnlPatient)
        Me.tabPatient.Controls.Add(Me.pnlPatientList)
        Me.tabPatient.Controls.Add(Me.Panel2)
        Me.tabPatient.Location = New System.Drawing.Point(4, 22)
        Me.tabPatient.Name = "tabPatient"
        Me.tabPatient.Size = New System.Drawing.Size(370, 479)
        Me.tabPatient.TabIndex = 0
        Me.tabPatient.Text = "Patient"
        '
        'pnlPatient
        '
        Me.pnlPatient.AutoScroll = True
        Me.pnlPatient.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.pnlPatient.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlPatient.Controls.Add(Me.cmdChange)
        Me.pnlPatient.Controls.Add(Me.chkExportPatient)
        Me.pnlPatient.Controls.Add(Me.lblPatPageRange)
        Me.pnlPatient.Controls.Add(Me.Label10)
        Me.pnlPatient.Controls.Add(Me.lblPatPayer)
        Me.pnlPatient.Controls.Add(Me.Label8)
        Me.pnlPatient.Controls.Add(Me.Label7)
        Me.pnlPatient.Controls.Add(Me.Label6)
        Me.pnlPatient.Controls.Add(Me.Label5)
        Me.pnlPatient.Controls.Add(Me.Label4)
        Me.pnlPatient.Controls.Add(Me.Label2)
        Me.pnlPatient.Controls.Add(Me.cmdSearch)
        Me.pnlPatient.Controls.Add(Me.txtPatPageRange)
        Me.pnlPatient.Controls.Add(Me.txtPatLastName)
        Me.pnlPatient.Controls.Add(Me.dtpAdmitDate)
        Me.pnlPatient.Controls.Add(Me.dtpDOB)
        Me.pnlPatient.Controls.Add(Me.lblPayerReq)
        Me.pnlPatient.Controls.Add(Me.lblAdmitDateReq)
        Me.pnlPatient.Controls.Add(Me.lblInsIDReq)
        Me.pnlPatient.Controls.Add(Me.lblMRNReq)
        Me.pnlPatient.Controls.Add(Me.lblFNameReq)
        Me.pnlPatient.Controls.Add(Me.lblDOBReq)
        Me.pnlPatient.Controls.Add(Me.lblAcctNoReq)
        Me.pnlPatient.Controls.Add(Me.lblLNameReq)
        Me.pnlPatient.Controls.Add(Me.cboPatPayer)
        Me.pnlPatient.Controls.Add(Me.lblComments)
        Me.pnlPatient.Controls.Add(Me.txtComments)
        Me.pnlPatient.Controls.Add(Me.txtPatInsID)
        Me.pnlPatient.Controls.Add(Me.txtPatMRN)
        Me.pnlPatient.Controls.Add(Me.txtPatAcctNo)
        Me.pnlPatient.Controls.Add(Me.txtPatFirstName)
        Me.pnlPatient.Location = New System.Drawing.Point(0, 48)
        Me.pnlPatient.Name = "pnlPatient"
        Me.pnlPatient.Size = New System.Drawing.Size(370, 385)
        Me.pnlPatient.TabIndex = 47
        '
        'cmdChange
        '
        Me.cmdChange.BackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdChange.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdChange.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChange.ForeColor = System.Drawing.Color.White
        Me.cmdChange.Location = New System.Drawing.Point(267, 11)
        Me.cmdChange.Name = "cmdChange"
        Me.cmdChange.Size = New System.Drawing.Size(61, 23)
        Me.cmdChange.TabIndex = 77
        Me.cmdChange.Text = "Change"
        Me.cmdChange.UseVisualStyleBackColor = False
        '
        'chkExportPatient
        '
        Me.chkExportPatient.AutoSize = True
        Me.chkExportPatient.BackColor = System.Drawing.Color.Transparent
        Me.chkExportPatient.Location = New System.Drawing.Point(8, 384)
        Me.chkExportPatient.Name = "chkExportPatient"
        Me.chkExportPatient.Size = New System.Drawing.Size(154, 17)
        Me.chkExportPatient.TabIndex = 76
        Me.chkExportPatient.Text = "Mark this patient for export."
        Me.chkExportPatient.UseVisualStyleBackColor = False
        '
        'lblPatPageRange
        '
        Me.lblPatPageRange.BackColor = System.Drawing.Color.Transparent
        Me.lblPatPageRange.Location = New System.Drawing.Point(8, 251)
        Me.lblPatPageRange.Name = "lblPatPageRange"
        Me.lblPatPageRange.Size = New System.Drawing.Size(100, 16)
        Me.lblPatPageRange.TabIndex = 75
        Me.lblPatPageRange.Text = "Page Range:"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(8, 190)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(100, 16)
        Me.Label10.TabIndex = 74
        Me.Label10.Text = "Admit Date:"
        '
        'lblPatPayer
        '
        Me.lblPatPayer.BackColor = System.Drawing.Color.Transparent
        Me.lblPatPayer.Location = New System.Drawing.Point(8, 165)
        Me.lblPatPayer.Name = "lblPatPayer"
        Me.lblPatPayer.Size = New System.Drawing.Size(100, 16)
        Me.lblPatPayer.TabIndex = 73
        Me.lblPatPayer.Text = "Payer:"
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(8, 140)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 16)
        Me.Label8.TabIndex = 72
        Me.Label8.Text = "Insurance ID:"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(8, 115)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 16)
        Me.Label7.TabIndex = 71
        Me.Label7.Text = "Birth Date:"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(8, 90)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 16)
        Me.Label6.TabIndex = 70
        Me.Label6.Text = "MRN:"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(8, 65)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 16)
        Me.Label5.TabIndex = 69
        Me.Label5.Text = "Account #:"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(8, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 16)
        Me.Label4.TabIndex = 68
        Me.Label4.Text = "First Name:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(8, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 16)
        Me.Label2.TabIndex = 67
        Me.Label2.Text = "Last Name:"
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSearch.ForeColor = System.Drawing.Color.White
        Me.cmdSearch.Location = New System.Drawing.Point(267, 11)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(61, 23)
        Me.cmdSearch.TabIndex = 11
        Me.cmdSearch.Text = "Search"
        Me.cmdSearch.UseVisualStyleBackColor = False
        '
        'txtPatPageRange
        '
        Me.txtPatPageRange.Location = New System.Drawing.Point(109, 248)
        Me.txtPatPageRange.MaxLength = 50
        Me.txtPatPageRange.Name = "txtPatPageRange"
        Me.txtPatPageRange.Size = New System.Drawing.Size(132, 20)
        Me.txtPatPageRange.TabIndex = 8
        '
        'txtPatLastName
        '
        Me.txtPatLastName.Location = New System.Drawing.Point(109, 12)
        Me.txtPatLastName.MaxLength = 50
        Me.txtPatLastName.Name = "txtPatLastName"
        Me.txtPatLastName.Size = New System.Drawing.Size(132, 20)
        Me.txtPatLastName.TabIndex = 0
        '
        'dtpAdmitDate
        '
        Me.dtpAdmitDate.AcceptsBackSpaceKey = True
        Me.dtpAdmitDate.AcceptsDeleteKey = True
        Me.dtpAdmitDate.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpAdmitDate.CalendarForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.dtpAdmitDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.dtpAdmitDate.CustomFormat = "MM/dd/yyyy"
        Me.dtpAdmitDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpAdmitDate.ForeColor = System.Drawing.Color.Black
        Me.dtpAdmitDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpAdmitDate.HighlightPackWhenDroppedDown = True
        Me.dtpAdmitDate.JumpToNextFieldOnEdition = True
        Me.dtpAdmitDate.Location = New System.Drawing.Point(109, 188)
        Me.dtpAdmitDate.MaxDate = New Date(9998, 12, 31, 0, 0, 0, 0)
        Me.dtpAdmitDate.MinDate = New Date(1753, 1, 1, 0, 0, 0, 0)
        Me.dtpAdmitDate.Name = "dtpAdmitDate"
        Me.dtpAdmitDate.NullString = "__/__/____"
        Me.dtpAdmitDate.Offset = New System.Drawing.Size(3, 0)
        Me.dtpAdmitDate.Size = New System.Drawing.Size(132, 20)
        Me.dtpAdmitDate.TabIndex = 7
        Me.dtpAdmitDate.TabKeyNavigationMode = RenbeTra.SmartFieldPackEditor.FieldPackEditor.TabKeyNavigationModes.ValidatedFields
        Me.dtpAdmitDate.Value = Nothing
        '
        'dtpDOB
        '
        Me.dtpDOB.AcceptsBackSpaceKey = True
        Me.dtpDOB.AcceptsDeleteKey = True
        Me.dtpDOB.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDOB.CalendarForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.dtpDOB.Cursor = System.Windows.Forms.Cursors.Default
        Me.dtpDOB.CustomFormat = "MM/dd/yyyy"
        Me.dtpDOB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDOB.ForeColor = System.Drawing.Color.Black
        Me.dtpDOB.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDOB.HighlightPackWhenDroppedDown = True
        Me.dtpDOB.JumpToNextFieldOnEdition = True
        Me.dtpDOB.Location = New System.Drawing.Point(109, 112)
        Me.dtpDOB.MaxDate = New Date(9998, 12, 31, 0, 0, 0, 0)
        Me.dtpDOB.MinDate = New Date(1753, 1, 1, 0, 0, 0, 0)
        Me.dtpDOB.Name = "dtpDOB"
        Me.dtpDOB.NullString = "__/__/____"
        Me.dtpDOB.Offset = New System.Drawing.Size(3, 0)
        Me.dtpDOB.Size = New System.Drawing.Size(132, 20)
        Me.dtpDOB.TabIndex = 4
        Me.dtpDOB.TabKeyNavigationMode = RenbeTra.SmartFieldPackEditor.FieldPackEditor.TabKeyNavigationModes.ValidatedFields
        Me.dtpDOB.Value = Nothing
        '
        'lblPayerReq
        '
        Me.lblPayerReq.AutoSize = True
        Me.lblPayerReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayerReq.ForeColor = System.Drawing.Color.Red
        Me.lblPayerReq.Location = New System.Drawing.Point(242, 162)
        Me.lblPayerReq.Name = "lblPayerReq"
        Me.lblPayerReq.Size = New System.Drawing.Size(13, 16)
        Me.lblPayerReq.TabIndex = 55
        Me.lblPayerReq.Text = "*"
        Me.lblPayerReq.Visible = False
        '
        'lblAdmitDateReq
        '
        Me.lblAdmitDateReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdmitDateReq.ForeColor = System.Drawing.Color.Red
        Me.lblAdmitDateReq.Location = New System.Drawing.Point(242, 189)
        Me.lblAdmitDateReq.Name = "lblAdmitDateReq"
        Me.lblAdmitDateReq.Size = New System.Drawing.Size(10, 16)
        Me.lblAdmitDateReq.TabIndex = 61
        Me.lblAdmitDateReq.Text = "*"
        Me.lblAdmitDateReq.Visible = False
        '
        'lblInsIDReq
        '
        Me.lblInsIDReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInsIDReq.ForeColor = System.Drawing.Color.Red
        Me.lblInsIDReq.Location = New System.Drawing.Point(242, 137)
        Me.lblInsIDReq.Name = "lblInsIDReq"
        Me.lblInsIDReq.Size = New System.Drawing.Size(10, 16)
        Me.lblInsIDReq.TabIndex = 54
        Me.lblInsIDReq.Text = "*"
        Me.lblInsIDReq.Visible = False
        '
        'lblMRNReq
        '
        Me.lblMRNReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMRNReq.ForeColor = System.Drawing.Color.Red
        Me.lblMRNReq.Location = New System.Drawing.Point(242, 87)
        Me.lblMRNReq.Name = "lblMRNReq"
        Me.lblMRNReq.Size = New System.Drawing.Size(10, 16)
        Me.lblMRNReq.TabIndex = 53
        Me.lblMRNReq.Text = "*"
        Me.lblMRNReq.Visible = False
        '
        'lblFNameReq
        '
        Me.lblFNameReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFNameReq.ForeColor = System.Drawing.Color.Red
        Me.lblFNameReq.Location = New System.Drawing.Point(242, 38)
        Me.lblFNameReq.Name = "lblFNameReq"
        Me.lblFNameReq.Size = New System.Drawing.Size(10, 16)
        Me.lblFNameReq.TabIndex = 52
        Me.lblFNameReq.Text = "*"
        Me.lblFNameReq.Visible = False
        '
        'lblDOBReq
        '
        Me.lblDOBReq.AutoSize = True
        Me.lblDOBReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDOBReq.ForeColor = System.Drawing.Color.Red
        Me.lblDOBReq.Location = New System.Drawing.Point(242, 113)
        Me.lblDOBReq.Name = "lblDOBReq"
        Me.lblDOBReq.Size = New System.Drawing.Size(13, 16)
        Me.lblDOBReq.TabIndex = 51
        Me.lblDOBReq.Text = "*"
        Me.lblDOBReq.Visible = False
        '
        'lblAcctNoReq
        '
        Me.lblAcctNoReq.AutoSize = True
        Me.lblAcctNoReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAcctNoReq.ForeColor = System.Drawing.Color.Red
        Me.lblAcctNoReq.Location = New System.Drawing.Point(242, 62)
        Me.lblAcctNoReq.Name = "lblAcctNoReq"
        Me.lblAcctNoReq.Size = New System.Drawing.Size(13, 16)
        Me.lblAcctNoReq.TabIndex = 50
        Me.lblAcctNoReq.Text = "*"
        Me.lblAcctNoReq.Visible = False
        '
        'lblLNameReq
        '
        Me.lblLNameReq.AutoSize = True
        Me.lblLNameReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLNameReq.ForeColor = System.Drawing.Color.Red
        Me.lblLNameReq.Location = New System.Drawing.Point(242, 14)
        Me.lblLNameReq.Name = "lblLNameReq"
        Me.lblLNameReq.Size = New System.Drawing.Size(13, 16)
        Me.lblLNameReq.TabIndex = 49
        Me.lblLNameReq.Text = "*"
        Me.lblLNameReq.Visible = False
        '
        'cboPatPayer
        '
        Me.cboPatPayer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboPatPayer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboPatPayer.DropDownWidth = 264
        Me.cboPatPayer.FormattingEnabled = True
        Me.cboPatPayer.Location = New System.Drawing.Point(109, 162)
        Me.cboPatPayer.Name = "cboPatPayer"
        Me.cboPatPayer.Size = New System.Drawing.Size(132, 21)
        Me.cboPatPayer.TabIndex = 6
        '
        'lblComments
        '
        Me.lblComments.AutoSize = True
        Me.lblComments.BackColor = System.Drawing.Color.Transparent
        Me.lblComments.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComments.Location = New System.Drawing.Point(8, 272)
        Me.lblComments.Name = "lblComments"
        Me.lblComments.Size = New System.Drawing.Size(59, 13)
        Me.lblComments.TabIndex = 42
        Me.lblComments.Text = "Comments:"
        '
        'txtComments
        '
        Me.txtComments.Location = New System.Drawing.Point(8, 288)
        Me.txtComments.Multiline = True
        Me.txtComments.Name = "txtComments"
        Me.txtComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtComments.Size = New System.Drawing.Size(320, 84)
        Me.txtComments.TabIndex = 10
        '
        'txtPatInsID
        '
        Me.txtPatInsID.Location = New System.Drawing.Point(109, 137)
        Me.txtPatInsID.MaxLength = 50
        Me.txtPatInsID.Name = "txtPatInsID"
        Me.txtPatInsID.Size = New System.Drawing.Size(132, 20)
        Me.txtPatInsID.TabIndex = 5
        '
        'txtPatMRN
        '
        Me.txtPatMRN.Location = New System.Drawing.Point(109, 87)
        Me.txtPatMRN.MaxLength = 50
        Me.txtPatMRN.Name = "txtPatMRN"
        Me.txtPatMRN.Size = New System.Drawing.Size(132, 20)
        Me.txtPatMRN.TabIndex = 3
        '
        'txtPatAcctNo
        '
        Me.txtPatAcctNo.Location = New System.Drawing.Point(109, 62)
        Me.txtPatAcctNo.MaxLength = 50
        Me.txtPatAcctNo.Name = "txtPatAcctNo"
        Me.txtPatAcctNo.Size = New System.Drawing.Size(132, 20)
        Me.txtPatAcctNo.TabIndex = 2
        '
        'txtPatFirstName
        '
        Me.txtPatFirstName.Location = New System.Drawing.Point(109, 37)
        Me.txtPatFirstName.MaxLength = 50
        Me.txtPatFirstName.Name = "txtPatFirstName"
        Me.txtPatFirstName.Size = New System.Drawing.Size(132, 20)
        Me.txtPatFirstName.TabIndex = 1
        '
        'pnlPatientList
        '
        Me.pnlPatientList.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlPatientList.Controls.Add(Me.patientListView)
        Me.pnlPatientList.Location = New System.Drawing.Point(11, 48)
        Me.pnlPatientList.Name = "pnlPatientList"
        Me.pnlPatientList.Size = New System.Drawing.Size(327, 376)
        Me.pnlPatientList.TabIndex = 49
        '
        'patientListView
        '
        Me.patientListView.AutoScroll = True
        Me.patientListView.BackColor = System.Drawing.Color.Transparent
        Me.patientListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.patientListView.Location = New System.Drawing.Point(0, 0)
        Me.patientListView.Name = "patientListView"
        Me.patientListView.Size = New System.Drawing.Size(327, 376)
        Me.patientListView.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.ToolStrip3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(370, 32)
        Me.Panel2.TabIndex = 48
        '
        'ToolStrip3
        '
        Me.ToolStrip3.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ToolStrip3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ToolStrip3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbtnAddPatient, Me.ToolStripSeparator4, Me.tsbtnSavePatient, Me.ToolStripSeparator6, Me.tsbtnSaveAddPatient, Me.ToolStripSeparator5, Me.tsbtnViewPatients, Me.tsbtnSaveReusePatient})
        Me.ToolStrip3.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip3.Location = New System.Drawing.Point(0, 5)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(368, 25)
        Me.ToolStrip3.TabIndex = 0
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'tsbtnAddPatient
        '
        Me.tsbtnAddPatient.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbtnAddPatient.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbtnAddPatient.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnAddPatient.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnAddPatient.Name = "tsbtnAddPatient"
        Me.tsbtnAddPatient.Size = New System.Drawing.Size(73, 22)
        Me.tsbtnAddPatient.Text = "Add Patient"
        Me.tsbtnAddPatient.ToolTipText = "Add new patient to index list."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsbtnSavePatient
        '
        Me.tsbtnSavePatient.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbtnSavePatient.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbtnSavePatient.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnSavePatient.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnSavePatient.Name = "tsbtnSavePatient"
        Me.tsbtnSavePatient.Size = New System.Drawing.Size(35, 22)
        Me.tsbtnSavePatient.Text = "Save"
        Me.tsbtnSavePatient.ToolTipText = "Save patient to index list."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'tsbtnSaveAddPatient
        '
        Me.tsbtnSaveAddPatient.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbtnSaveAddPatient.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbtnSaveAddPatient.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnSaveAddPatient.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnSaveAddPatient.Name = "tsbtnSaveAddPatient"
        Me.tsbtnSaveAddPatient.Size = New System.Drawing.Size(62, 22)
        Me.tsbtnSaveAddPatient.Text = "Save/Add"
        Me.tsbtnSaveAddPatient.ToolTipText = "Save patient to index list, and add another patient."
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tsbtnViewPatients
        '
        Me.tsbtnViewPatients.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbtnViewPatients.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbtnViewPatients.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbtnViewPatients.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnViewPatients.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnViewPatients.Name = "tsbtnViewPatients"
        Me.tsbtnViewPatients.Size = New System.Drawing.Size(81, 22)
        Me.tsbtnViewPatients.Text = "View Patients"
        Me.tsbtnViewPatients.ToolTipText = "View patient index list."
        '
        'tsbtnSaveReusePatient
        '
        Me.tsbtnSaveReusePatient.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbtnSaveReusePatient.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline)
        Me.tsbtnSaveReusePatient.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbtnSaveReusePatient.Image = CType(resources.GetObject("tsbtnSaveReusePatient.Image"), System.Drawing.Image)
        Me.tsbtnSaveReusePatient.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnSaveReusePatient.Name = "tsbtnSaveReusePatient"
        Me.tsbtnSaveReusePatient.Size = New System.Drawing.Size(71, 22)
        Me.tsbtnSaveReusePatient.Text = "Save/Reuse"
        '
        'tabFax
        '
        Me.tabFax.AutoScroll = True
        Me.tabFax.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.tabFax.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.tabFax.Controls.Add(Me.gbDestCodes)
        Me.tabFax.Controls.Add(Me.gbCoversheet)
        Me.tabFax.Controls.Add(Me.gbPages)
        Me.tabFax.Controls.Add(Me.chkIncludeCover)
        Me.tabFax.Location = New System.Drawing.Point(4, 22)
        Me.tabFax.Name = "tabFax"
        Me.tabFax.Size = New System.Drawing.Size(370, 479)
        Me.tabFax.TabIndex = 3
        Me.tabFax.Text = "Fax"
        '
        'gbDestCodes
        '
        Me.gbDestCodes.BackColor = System.Drawing.Color.Transparent
        Me.gbDestCodes.Controls.Add(Me.tabFaxNumbers)
        Me.gbDestCodes.Controls.Add(Me.lblFaxInstructions2)
        Me.gbDestCodes.Controls.Add(Me.txtFaxNumber)
        Me.gbDestCodes.Controls.Add(Me.lblFaxInstructions1)
        Me.gbDestCodes.Controls.Add(Me.lblFaxNumber)
        Me.gbDestCodes.Location = New System.Drawing.Point(13, 48)
        Me.gbDestCodes.Name = "gbDestCodes"
        Me.gbDestCodes.Size = New System.Drawing.Size(338, 322)
        Me.gbDestCodes.TabIndex = 30
        Me.gbDestCodes.TabStop = False
        Me.gbDestCodes.Text = "Select Destinations"
        '
        'tabFaxNumbers
        '
        Me.tabFaxNumbers.Controls.Add(Me.TabPage1)
        Me.tabFaxNumbers.Controls.Add(Me.TabPage2)
        Me.tabFaxNumbers.Location = New System.Drawing.Point(13, 19)
        Me.tabFaxNumbers.Name = "tabFaxNumbers"
        Me.tabFaxNumbers.SelectedIndex = 0
        Me.tabFaxNumbers.Size = New System.Drawing.Size(319, 230)
        Me.tabFaxNumbers.TabIndex = 32
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.TabPage1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage1.Controls.Add(Me.tvFaxFavorites)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(311, 204)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Fax Favorites"
        '
        'tvFaxFavorites
        '
        Me.tvFaxFavorites.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvFaxFavorites.CheckBoxes = True
        Me.tvFaxFavorites.Location = New System.Drawing.Point(3, 3)
        Me.tvFaxFavorites.Name = "tvFaxFavorites"
        Me.tvFaxFavorites.Size = New System.Drawing.Size(304, 195)
        Me.tvFaxFavorites.TabIndex = 30
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.TabPage2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage2.Controls.Add(Me.tvDestCodes)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(311, 204)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Fax Numbers"
        '
        'tvDestCodes
        '
        Me.tvDestCodes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvDestCodes.CheckBoxes = True
        Me.tvDestCodes.Location = New System.Drawing.Point(3, 3)
        Me.tvDestCodes.Name = "tvDestCodes"
        Me.tvDestCodes.Size = New System.Drawing.Size(304, 195)
        Me.tvDestCodes.TabIndex = 29
        '
        'lblFaxInstructions2
        '
        Me.lblFaxInstructions2.AutoSize = True
        Me.lblFaxInstructions2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFaxInstructions2.Location = New System.Drawing.Point(12, 303)
        Me.lblFaxInstructions2.Name = "lblFaxInstructions2"
        Me.lblFaxInstructions2.Size = New System.Drawing.Size(291, 13)
        Me.lblFaxInstructions2.TabIndex = 31
        Me.lblFaxInstructions2.Text = "Multiple numbers may be entered, separated by a semicolon."
        '
        'txtFaxNumber
        '
        Me.txtFaxNumber.Location = New System.Drawing.Point(156, 255)
        Me.txtFaxNumber.Name = "txtFaxNumber"
        Me.txtFaxNumber.Size = New System.Drawing.Size(112, 20)
        Me.txtFaxNumber.TabIndex = 28
        '
        'lblFaxInstructions1
        '
        Me.lblFaxInstructions1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFaxInstructions1.Location = New System.Drawing.Point(12, 276)
        Me.lblFaxInstructions1.Name = "lblFaxInstructions1"
        Me.lblFaxInstructions1.Size = New System.Drawing.Size(291, 27)
        Me.lblFaxInstructions1.TabIndex = 30
        Me.lblFaxInstructions1.Text = "Internal ext. use 4 or 5 digits, external use 10 digits, international use 10+ di" & _
            "gits."
        '
        'lblFaxNumber
        '
        Me.lblFaxNumber.AutoSize = True
        Me.lblFaxNumber.Location = New System.Drawing.Point(10, 258)
        Me.lblFaxNumber.Name = "lblFaxNumber"
        Me.lblFaxNumber.Size = New System.Drawing.Size(144, 13)
        Me.lblFaxNumber.TabIndex = 12
        Me.lblFaxNumber.Text = "Enter Additional Fax Number:"
        '
        'gbCoversheet
        '
        Me.gbCoversheet.BackColor = System.Drawing.Color.Transparent
        Me.gbCoversheet.Controls.Add(Me.Label3)
        Me.gbCoversheet.Controls.Add(Me.txtToLocation)
        Me.gbCoversheet.Controls.Add(Me.lnkCSNotes)
        Me.gbCoversheet.Controls.Add(Me.cboCSNotes)
        Me.gbCoversheet.Controls.Add(Me.txtMessage)
        Me.gbCoversheet.Controls.Add(Me.lblMessage)
        Me.gbCoversheet.Controls.Add(Me.lblCompany)
        Me.gbCoversheet.Controls.Add(Me.lblFrom)
        Me.gbCoversheet.Controls.Add(Me.lblTo)
        Me.gbCoversheet.Controls.Add(Me.txtCompany)
        Me.gbCoversheet.Controls.Add(Me.txtFrom)
        Me.gbCoversheet.Controls.Add(Me.txtTo)
        Me.gbCoversheet.Controls.Add(Me.txtSubject)
        Me.gbCoversheet.Controls.Add(Me.lblSubject)
        Me.gbCoversheet.Location = New System.Drawing.Point(13, 31)
        Me.gbCoversheet.Name = "gbCoversheet"
        Me.gbCoversheet.Size = New System.Drawing.Size(338, 266)
        Me.gbCoversheet.TabIndex = 10
        Me.gbCoversheet.TabStop = False
        Me.gbCoversheet.Text = "Cover Sheet Details"
        Me.gbCoversheet.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 13)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Location:"
        '
        'txtToLocation
        '
        Me.txtToLocation.Location = New System.Drawing.Point(63, 49)
        Me.txtToLocation.MaxLength = 56
        Me.txtToLocation.Name = "txtToLocation"
        Me.txtToLocation.Size = New System.Drawing.Size(240, 20)
        Me.txtToLocation.TabIndex = 22
        '
        'lnkCSNotes
        '
        Me.lnkCSNotes.AutoSize = True
        Me.lnkCSNotes.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.lnkCSNotes.Location = New System.Drawing.Point(9, 237)
        Me.lnkCSNotes.Name = "lnkCSNotes"
        Me.lnkCSNotes.Size = New System.Drawing.Size(95, 13)
        Me.lnkCSNotes.TabIndex = 27
        Me.lnkCSNotes.TabStop = True
        Me.lnkCSNotes.Text = "Coversheet Notes:"
        Me.ToolTip.SetToolTip(Me.lnkCSNotes, "Manage Coversheet Notes")
        '
        'cboCSNotes
        '
        Me.cboCSNotes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCSNotes.FormattingEnabled = True
        Me.cboCSNotes.Location = New System.Drawing.Point(110, 234)
        Me.cboCSNotes.Name = "cboCSNotes"
        Me.cboCSNotes.Size = New System.Drawing.Size(193, 21)
        Me.cboCSNotes.TabIndex = 27
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(64, 162)
        Me.txtMessage.MaxLength = 1181
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMessage.Size = New System.Drawing.Size(239, 56)
        Me.txtMessage.TabIndex = 26
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(20, 165)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(38, 13)
        Me.lblMessage.TabIndex = 10
        Me.lblMessage.Text = "Notes:"
        '
        'lblCompany
        '
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Location = New System.Drawing.Point(8, 107)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(51, 13)
        Me.lblCompany.TabIndex = 7
        Me.lblCompany.Text = "Location:"
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(27, 82)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(33, 13)
        Me.lblFrom.TabIndex = 6
        Me.lblFrom.Text = "From:"
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(40, 28)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(23, 13)
        Me.lblTo.TabIndex = 5
        Me.lblTo.Text = "To:"
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(64, 103)
        Me.txtCompany.MaxLength = 56
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(239, 20)
        Me.txtCompany.TabIndex = 24
        '
        'txtFrom
        '
        Me.txtFrom.Location = New System.Drawing.Point(63, 78)
        Me.txtFrom.MaxLength = 56
        Me.txtFrom.Name = "txtFrom"
        Me.txtFrom.Size = New System.Drawing.Size(116, 20)
        Me.txtFrom.TabIndex = 23
        '
        'txtTo
        '
        Me.txtTo.Location = New System.Drawing.Point(64, 24)
        Me.txtTo.MaxLength = 56
        Me.txtTo.Name = "txtTo"
        Me.txtTo.Size = New System.Drawing.Size(116, 20)
        Me.txtTo.TabIndex = 21
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(64, 134)
        Me.txtSubject.MaxLength = 56
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(239, 20)
        Me.txtSubject.TabIndex = 25
        '
        'lblSubject
        '
        Me.lblSubject.AutoSize = True
        Me.lblSubject.Location = New System.Drawing.Point(16, 138)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(46, 13)
        Me.lblSubject.TabIndex = 0
        Me.lblSubject.Text = "Subject:"
        '
        'gbPages
        '
        Me.gbPages.BackColor = System.Drawing.Color.Transparent
        Me.gbPages.Controls.Add(Me.txtPages)
        Me.gbPages.Controls.Add(Me.lblPageRange)
        Me.gbPages.Controls.Add(Me.lblOr)
        Me.gbPages.Controls.Add(Me.chkAllPages)
        Me.gbPages.Location = New System.Drawing.Point(12, 384)
        Me.gbPages.Name = "gbPages"
        Me.gbPages.Size = New System.Drawing.Size(339, 48)
        Me.gbPages.TabIndex = 28
        Me.gbPages.TabStop = False
        Me.gbPages.Text = "Pages"
        '
        'txtPages
        '
        Me.txtPages.Enabled = False
        Me.txtPages.Location = New System.Drawing.Point(176, 17)
        Me.txtPages.Name = "txtPages"
        Me.txtPages.Size = New System.Drawing.Size(128, 20)
        Me.txtPages.TabIndex = 30
        '
        'lblPageRange
        '
        Me.lblPageRange.AutoSize = True
        Me.lblPageRange.Enabled = False
        Me.lblPageRange.Location = New System.Drawing.Point(81, 21)
        Me.lblPageRange.Name = "lblPageRange"
        Me.lblPageRange.Size = New System.Drawing.Size(91, 13)
        Me.lblPageRange.TabIndex = 29
        Me.lblPageRange.Text = "Page List/Range:"
        '
        'lblOr
        '
        Me.lblOr.AutoSize = True
        Me.lblOr.Location = New System.Drawing.Point(57, 21)
        Me.lblOr.Name = "lblOr"
        Me.lblOr.Size = New System.Drawing.Size(22, 13)
        Me.lblOr.TabIndex = 28
        Me.lblOr.Text = "-or-"
        '
        'chkAllPages
        '
        Me.chkAllPages.Checked = True
        Me.chkAllPages.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllPages.Location = New System.Drawing.Point(13, 17)
        Me.chkAllPages.Name = "chkAllPages"
        Me.chkAllPages.Size = New System.Drawing.Size(44, 24)
        Me.chkAllPages.TabIndex = 29
        Me.chkAllPages.Text = "All"
        '
        'chkIncludeCover
        '
        Me.chkIncludeCover.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncludeCover.Location = New System.Drawing.Point(13, 8)
        Me.chkIncludeCover.Name = "chkIncludeCover"
        Me.chkIncludeCover.Size = New System.Drawing.Size(179, 24)
        Me.chkIncludeCover.TabIndex = 20
        Me.chkIncludeCover.Text = "Add A Cover Sheet to Fax"
        '
        'tabNotify
        '
        Me.tabNotify.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.tabNotify.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.tabNotify.Controls.Add(Me.lblNotifyMsg)
        Me.tabNotify.Controls.Add(Me.txtNotifyMsg)
        Me.tabNotify.Controls.Add(Me.tvNotifyList)
        Me.tabNotify.Location = New System.Drawing.Point(4, 22)
        Me.tabNotify.Name = "tabNotify"
        Me.tabNotify.Size = New System.Drawing.Size(370, 479)
        Me.tabNotify.TabIndex = 2
        Me.tabNotify.Text = "Notify"
        '
        'lblNotifyMsg
        '
        Me.lblNotifyMsg.AutoSize = True
        Me.lblNotifyMsg.BackColor = System.Drawing.Color.Transparent
        Me.lblNotifyMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNotifyMsg.Location = New System.Drawing.Point(11, 277)
        Me.lblNotifyMsg.Name = "lblNotifyMsg"
        Me.lblNotifyMsg.Size = New System.Drawing.Size(99, 13)
        Me.lblNotifyMsg.TabIndex = 32
        Me.lblNotifyMsg.Text = "Message (optional):"
        '
        'txtNotifyMsg
        '
        Me.txtNotifyMsg.Location = New System.Drawing.Point(14, 293)
        Me.txtNotifyMsg.Multiline = True
        Me.txtNotifyMsg.Name = "txtNotifyMsg"
        Me.txtNotifyMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotifyMsg.Size = New System.Drawing.Size(344, 108)
        Me.txtNotifyMsg.TabIndex = 31
        '
        'tvNotifyList
        '
        Me.tvNotifyList.CheckBoxes = True
        Me.tvNotifyList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvNotifyList.Location = New System.Drawing.Point(14, 14)
        Me.tvNotifyList.Name = "tvNotifyList"
        Me.tvNotifyList.Size = New System.Drawing.Size(344, 244)
        Me.tvNotifyList.TabIndex = 30
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.dividerLine})
        Me.ShapeContainer2.Size = New System.Drawing.Size(397, 557)
        Me.ShapeContainer2.TabIndex = 43
        Me.ShapeContainer2.TabStop = False
        '
        'dividerLine
        '
        Me.dividerLine.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.dividerLine.BorderWidth = 2
        Me.dividerLine.Name = "dividerLine"
        Me.dividerLine.X1 = 395
        Me.dividerLine.X2 = 395
        Me.dividerLine.Y1 = 24
        Me.dividerLine.Y2 = 548
        '
        'msMainMenu
        '
        Me.msMainMenu.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.msMainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuSetting, Me.HelpToolStripMenuItem, Me.mnuTellUs})
        Me.msMainMenu.Location = New System.Drawing.Point(0, 0)
        Me.msMainMenu.Name = "msMainMenu"
        Me.msMainMenu.Size = New System.Drawing.Size(955, 24)
        Me.msMainMenu.Stretch = False
        Me.msMainMenu.TabIndex = 39
        Me.msMainMenu.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSave, Me.mnuCancel})
        Me.mnuFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "File"
        '
        'mnuSave
        '
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuSave.Size = New System.Drawing.Size(185, 22)
        Me.mnuSave.Text = "Send to Trace"
        '
        'mnuCancel
        '
        Me.mnuCancel.Name = "mnuCancel"
        Me.mnuCancel.Size = New System.Drawing.Size(185, 22)
        Me.mnuCancel.Text = "Discard"
        Me.mnuCancel.ToolTipText = "Cancel and Discard this GaltaTec"
        '
        'mnuSetting
        '
        Me.mnuSetting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSettings})
        Me.mnuSetting.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mnuSetting.Name = "mnuSetting"
        Me.mnuSetting.Size = New System.Drawing.Size(61, 20)
        Me.mnuSetting.Text = "Settings"
        '
        'mnuSettings
        '
        Me.mnuSettings.Name = "mnuSettings"
        Me.mnuSettings.Size = New System.Drawing.Size(125, 22)
        Me.mnuSettings.Text = "Settings..."
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelp})
        Me.HelpToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        Me.HelpToolStripMenuItem.Visible = False
        '
        'mnuHelp
        '
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(177, 22)
        Me.mnuHelp.Text = "Trace Online Help..."
        '
        'mnuTellUs
        '
        Me.mnuTellUs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mnuTellUs.Name = "mnuTellUs"
        Me.mnuTellUs.Size = New System.Drawing.Size(65, 20)
        Me.mnuTellUs.Text = "Tell Us!..."
        '
        'tbImageList
        '
        Me.tbImageList.ImageStream = CType(resources.GetObject("tbImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.tbImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.tbImageList.Images.SetKeyName(0, "")
        Me.tbImageList.Images.SetKeyName(1, "")
        Me.tbImageList.Images.SetKeyName(2, "")
        Me.tbImageList.Images.SetKeyName(3, "")
        Me.tbImageList.Images.SetKeyName(4, "")
        Me.tbImageList.Images.SetKeyName(5, "")
        Me.tbImageList.Images.SetKeyName(6, "")
        Me.tbImageList.Images.SetKeyName(7, "")
        Me.tbImageList.Images.SetKeyName(8, "")
        '
        'ToolStrip2
        '
        Me.ToolStrip2.AutoSize = False
        Me.ToolStrip2.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ToolStrip2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslblDocLabel, Me.tstxtDocLabel, Me.tscboDocList, Me.tsbtnEditDocList, Me.ToolStripSeparator1, Me.tsbtnAppendMode, Me.ToolStripSeparator3, Me.tslblOf, Me.tslblDocCount, Me.ToolStripSeparator2, Me.tslblTotalPages, Me.tslblDocPages})
        Me.ToolStrip2.Location = New System.Drawing.Point(397, 24)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolStrip2.Size = New System.Drawing.Size(558, 25)
        Me.ToolStrip2.TabIndex = 16
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'tslblDocLabel
        '
        Me.tslblDocLabel.ActiveLinkColor = System.Drawing.SystemColors.Highlight
        Me.tslblDocLabel.AutoToolTip = True
        Me.tslblDocLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tslblDocLabel.ForeColor = System.Drawing.SystemColors.Highlight
        Me.tslblDocLabel.IsLink = True
        Me.tslblDocLabel.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.tslblDocLabel.Name = "tslblDocLabel"
        Me.tslblDocLabel.Size = New System.Drawing.Size(63, 22)
        Me.tslblDocLabel.Text = "Document"
        Me.tslblDocLabel.ToolTipText = "Add/edit name for this document."
        '
        'tstxtDocLabel
        '
        Me.tstxtDocLabel.Name = "tstxtDocLabel"
        Me.tstxtDocLabel.Size = New System.Drawing.Size(200, 25)
        Me.tstxtDocLabel.Visible = False
        '
        'tscboDocList
        '
        Me.tscboDocList.AutoSize = False
        Me.tscboDocList.AutoToolTip = True
        Me.tscboDocList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscboDocList.DropDownWidth = 40
        Me.tscboDocList.Name = "tscboDocList"
        Me.tscboDocList.Size = New System.Drawing.Size(40, 23)
        '
        'tsbtnEditDocList
        '
        Me.tsbtnEditDocList.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbtnEditDocList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnEditDocList.Image = CType(resources.GetObject("tsbtnEditDocList.Image"), System.Drawing.Image)
        Me.tsbtnEditDocList.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnEditDocList.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnEditDocList.Name = "tsbtnEditDocList"
        Me.tsbtnEditDocList.Size = New System.Drawing.Size(23, 22)
        Me.tsbtnEditDocList.ToolTipText = "Edit Document List"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbtnAppendMode
        '
        Me.tsbtnAppendMode.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbtnAppendMode.CheckOnClick = True
        Me.tsbtnAppendMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnAppendMode.Image = CType(resources.GetObject("tsbtnAppendMode.Image"), System.Drawing.Image)
        Me.tsbtnAppendMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnAppendMode.Name = "tsbtnAppendMode"
        Me.tsbtnAppendMode.Size = New System.Drawing.Size(23, 22)
        Me.tsbtnAppendMode.ToolTipText = "Turn On Append Mode"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tslblOf
        '
        Me.tslblOf.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tslblOf.Name = "tslblOf"
        Me.tslblOf.Size = New System.Drawing.Size(18, 22)
        Me.tslblOf.Text = "of"
        '
        'tslblDocCount
        '
        Me.tslblDocCount.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tslblDocCount.Name = "tslblDocCount"
        Me.tslblDocCount.Size = New System.Drawing.Size(14, 22)
        Me.tslblDocCount.Text = "#"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tslblTotalPages
        '
        Me.tslblTotalPages.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tslblTotalPages.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tslblTotalPages.Name = "tslblTotalPages"
        Me.tslblTotalPages.Size = New System.Drawing.Size(14, 22)
        Me.tslblTotalPages.Text = "#"
        '
        'tslblDocPages
        '
        Me.tslblDocPages.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tslblDocPages.Name = "tslblDocPages"
        Me.tslblDocPages.Size = New System.Drawing.Size(14, 22)
        Me.tslblDocPages.Text = "#"
        Me.tslblDocPages.Visible = False
        '
        'pnlViewer
        '
        Me.pnlViewer.BackColor = System.Drawing.SystemColors.Control
        Me.pnlViewer.Controls.Add(Me.pnlStatus)
        Me.pnlViewer.Controls.Add(Me.pdfViewer)
        Me.pnlViewer.Controls.Add(Me.ToolStrip4)
        Me.pnlViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlViewer.Location = New System.Drawing.Point(397, 49)
        Me.pnlViewer.Name = "pnlViewer"
        Me.pnlViewer.Size = New System.Drawing.Size(558, 532)
        Me.pnlViewer.TabIndex = 18
        '
        'pnlStatus
        '
        Me.pnlStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.pnlStatus.BackgroundImage = CType(resources.GetObject("pnlStatus.BackgroundImage"), System.Drawing.Image)
        Me.pnlStatus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pnlStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlStatus.Controls.Add(Me.Label1)
        Me.pnlStatus.Controls.Add(Me.lblCaption)
        Me.pnlStatus.Controls.Add(Me.lblPage)
        Me.pnlStatus.Location = New System.Drawing.Point(89, 175)
        Me.pnlStatus.Name = "pnlStatus"
        Me.pnlStatus.Size = New System.Drawing.Size(381, 183)
        Me.pnlStatus.TabIndex = 16
        Me.pnlStatus.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(-1, 82)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(381, 35)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Trace GaltaTec"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblCaption.Location = New System.Drawing.Point(132, 143)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(100, 16)
        Me.lblCaption.TabIndex = 25
        Me.lblCaption.Text = "Capturing page"
        '
        'lblPage
        '
        Me.lblPage.AutoSize = True
        Me.lblPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPage.Location = New System.Drawing.Point(232, 143)
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Size = New System.Drawing.Size(0, 16)
        Me.lblPage.TabIndex = 26
        '
        'pdfViewer
        '
        Me.pdfViewer.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pdfViewer.BorderWidth = 10
        Me.pdfViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pdfViewer.Document = Nothing
        Me.pdfViewer.HScrollBar = Gnostice.PDFOne.Windows.PDFViewer.ScrollBarVisibility.Never
        Me.pdfViewer.HScrollValue = 0
        Me.pdfViewer.KeyNavigationEnabled = True
        Me.pdfViewer.Location = New System.Drawing.Point(0, 25)
        Me.pdfViewer.Margin = New System.Windows.Forms.Padding(18, 39, 18, 39)
        Me.pdfViewer.Name = "pdfViewer"
        Me.pdfViewer.PageBufferCount = 2
        Me.pdfViewer.PageRotationAngle = Gnostice.PDFOne.Windows.PDFViewer.RotationAngle.CW_0
        Me.pdfViewer.Password = ""
        RenderingSettings1.AnnotsRenderingRule = CType((Gnostice.PDFOne.AnnotTypeFlags.kAll And Not Gnostice.PDFOne.AnnotTypeFlags.kPopupAnnots), Gnostice.PDFOne.ItemsRenderingRule)
        RenderingSettings1.FormfieldsRenderingRule = CType((Gnostice.PDFOne.AnnotTypeFlags.kAll And Not Gnostice.PDFOne.AnnotTypeFlags.kPopupAnnots), Gnostice.PDFOne.ItemsRenderingRule)
        ImageSettings1.ColorMode = Gnostice.PDFOne.ColorMode.Colored
        RenderingSettings1.Image = ImageSettings1
        RenderingSettings1.ItemsToRender = CType(31, Gnostice.PDFOne.ItemsToRender)
        ViewerPreferences1.RenderingSettings = RenderingSettings1
        Me.pdfViewer.Preferences = ViewerPreferences1
        PDFRenderOptions1.SmoothImages = True
        PDFRenderOptions1.SmoothLineart = True
        PDFRenderOptions1.SmoothText = True
        Me.pdfViewer.RenderingOptions = PDFRenderOptions1
        Me.pdfViewer.Size = New System.Drawing.Size(558, 507)
        Me.pdfViewer.StdZoomType = Gnostice.PDFOne.Windows.PDFViewer.StandardZoomType.ActualSize
        Me.pdfViewer.TabIndex = 19
        Me.pdfViewer.VScrollBar = Gnostice.PDFOne.Windows.PDFViewer.ScrollBarVisibility.Never
        Me.pdfViewer.VScrollValue = 0
        Me.pdfViewer.ZoomPercent = 100.0R
        '
        'ToolStrip4
        '
        Me.ToolStrip4.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbZoomIn, Me.tsbZoomOut})
        Me.ToolStrip4.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolStrip4.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolStrip4.Size = New System.Drawing.Size(558, 25)
        Me.ToolStrip4.TabIndex = 18
        Me.ToolStrip4.Text = "ToolStrip4"
        '
        'tsbZoomIn
        '
        Me.tsbZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbZoomIn.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbZoomIn.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbZoomIn.Image = CType(resources.GetObject("tsbZoomIn.Image"), System.Drawing.Image)
        Me.tsbZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbZoomIn.Name = "tsbZoomIn"
        Me.tsbZoomIn.Size = New System.Drawing.Size(67, 22)
        Me.tsbZoomIn.Text = "+ Zoom In"
        '
        'tsbZoomOut
        '
        Me.tsbZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbZoomOut.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsbZoomOut.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.tsbZoomOut.Image = CType(resources.GetObject("tsbZoomOut.Image"), System.Drawing.Image)
        Me.tsbZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbZoomOut.Name = "tsbZoomOut"
        Me.tsbZoomOut.Size = New System.Drawing.Size(74, 22)
        Me.tsbZoomOut.Text = "- Zoom Out"
        '
        'frmDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(955, 581)
        Me.Controls.Add(Me.pnlViewer)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.msMainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.msMainMenu
        Me.Menu = Me.mnuMain
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trace GaltaTec"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.tabPatient.ResumeLayout(False)
        Me.pnlPatient.ResumeLayout(False)
        Me.pnlPatient.PerformLayout()
        CType(Me.dtpAdmitDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpDOB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPatientList.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.tabFax.ResumeLayout(False)
        Me.gbDestCodes.ResumeLayout(False)
        Me.gbDestCodes.PerformLayout()
        Me.tabFaxNumbers.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.gbCoversheet.ResumeLayout(False)
        Me.gbCoversheet.PerformLayout()
        Me.gbPages.ResumeLayout(False)
        Me.gbPages.PerformLayout()
        Me.tabNotify.ResumeLayout(False)
        Me.tabNotify.PerformLayout()
        Me.msMainMenu.ResumeLayout(False)
        Me.msMainMenu.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.pnlViewer.ResumeLayout(False)
        Me.pnlViewer.PerformLayout()
        Me.pnlStatus.ResumeLayout(False)
        Me.pnlStatus.PerformLayout()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
