<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPhoto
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPhoto))
        Me.udtAdmitDate = New RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker()
        Me.udtDOB = New RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker()
        Me.lblPatAdmitDate = New System.Windows.Forms.Label()
        Me.lblFNameReq = New System.Windows.Forms.Label()
        Me.lblDOBReq = New System.Windows.Forms.Label()
        Me.lblLNameReq = New System.Windows.Forms.Label()
        Me.lblPatDOB = New System.Windows.Forms.Label()
        Me.txtPatMRN = New System.Windows.Forms.TextBox()
        Me.lblPatMRN = New System.Windows.Forms.Label()
        Me.txtPatAcctNo = New System.Windows.Forms.TextBox()
        Me.lblPatAcctNo = New System.Windows.Forms.Label()
        Me.txtPatFirstName = New System.Windows.Forms.TextBox()
        Me.lblPatFirstName = New System.Windows.Forms.Label()
        Me.txtPatLastName = New System.Windows.Forms.TextBox()
        Me.lblPatLastName = New System.Windows.Forms.Label()
        Me.picPatient = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.picCamera = New System.Windows.Forms.PictureBox()
        Me.txtPatAdmitDate = New System.Windows.Forms.TextBox()
        Me.txtPatDOB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbtnSave = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnCancel = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnFind = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnClear = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnPhoto = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.vidPatient = New AForge.Controls.VideoSourcePlayer()
        CType(Me.udtAdmitDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udtDOB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPatient, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.picCamera, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'udtAdmitDate
        '
        Me.udtAdmitDate.AcceptsBackSpaceKey = True
        Me.udtAdmitDate.AcceptsDeleteKey = True
        Me.udtAdmitDate.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.udtAdmitDate.CustomFormat = "MM/dd/yyyy"
        Me.udtAdmitDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.udtAdmitDate.HighlightPackWhenDroppedDown = True
        Me.udtAdmitDate.JumpToNextFieldOnEdition = True
        Me.udtAdmitDate.Location = New System.Drawing.Point(90, 205)
        Me.udtAdmitDate.MaxDate = New Date(9998, 12, 31, 0, 0, 0, 0)
        Me.udtAdmitDate.MinDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.udtAdmitDate.Name = "udtAdmitDate"
        Me.udtAdmitDate.NullString = "__/__/____"
        Me.udtAdmitDate.Offset = New System.Drawing.Size(3, 0)
        Me.udtAdmitDate.Size = New System.Drawing.Size(132, 20)
        Me.udtAdmitDate.TabIndex = 5
        Me.udtAdmitDate.TabKeyNavigationMode = RenbeTra.SmartFieldPackEditor.FieldPackEditor.TabKeyNavigationModes.NavigationThroughTextField
        Me.udtAdmitDate.Value = Nothing
        '
        'udtDOB
        '
        Me.udtDOB.AcceptsBackSpaceKey = True
        Me.udtDOB.AcceptsDeleteKey = True
        Me.udtDOB.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.udtDOB.CustomFormat = "MM/dd/yyyy"
        Me.udtDOB.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.udtDOB.HighlightPackWhenDroppedDown = True
        Me.udtDOB.JumpToNextFieldOnEdition = True
        Me.udtDOB.Location = New System.Drawing.Point(90, 120)
        Me.udtDOB.MaxDate = New Date(9998, 12, 31, 0, 0, 0, 0)
        Me.udtDOB.MinDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.udtDOB.Name = "udtDOB"
        Me.udtDOB.NullString = "__/__/____"
        Me.udtDOB.Offset = New System.Drawing.Size(3, 0)
        Me.udtDOB.Size = New System.Drawing.Size(132, 20)
        Me.udtDOB.TabIndex = 2
        Me.udtDOB.TabKeyNavigationMode = RenbeTra.SmartFieldPackEditor.FieldPackEditor.TabKeyNavigationModes.NavigationThroughTextField
        Me.udtDOB.Value = Nothing
        '
        'lblPatAdmitDate
        '
        Me.lblPatAdmitDate.AutoSize = True
        Me.lblPatAdmitDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatAdmitDate.Location = New System.Drawing.Point(22, 208)
        Me.lblPatAdmitDate.Name = "lblPatAdmitDate"
        Me.lblPatAdmitDate.Size = New System.Drawing.Size(62, 13)
        Me.lblPatAdmitDate.TabIndex = 85
        Me.lblPatAdmitDate.Text = "Admit Date:"
        '
        'lblFNameReq
        '
        Me.lblFNameReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFNameReq.ForeColor = System.Drawing.Color.Red
        Me.lblFNameReq.Location = New System.Drawing.Point(223, 95)
        Me.lblFNameReq.Name = "lblFNameReq"
        Me.lblFNameReq.Size = New System.Drawing.Size(10, 16)
        Me.lblFNameReq.TabIndex = 81
        Me.lblFNameReq.Text = "*"
        '
        'lblDOBReq
        '
        Me.lblDOBReq.AutoSize = True
        Me.lblDOBReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDOBReq.ForeColor = System.Drawing.Color.Red
        Me.lblDOBReq.Location = New System.Drawing.Point(222, 117)
        Me.lblDOBReq.Name = "lblDOBReq"
        Me.lblDOBReq.Size = New System.Drawing.Size(13, 16)
        Me.lblDOBReq.TabIndex = 80
        Me.lblDOBReq.Text = "*"
        '
        'lblLNameReq
        '
        Me.lblLNameReq.AutoSize = True
        Me.lblLNameReq.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLNameReq.ForeColor = System.Drawing.Color.Red
        Me.lblLNameReq.Location = New System.Drawing.Point(222, 70)
        Me.lblLNameReq.Name = "lblLNameReq"
        Me.lblLNameReq.Size = New System.Drawing.Size(13, 16)
        Me.lblLNameReq.TabIndex = 78
        Me.lblLNameReq.Text = "*"
        '
        'lblPatDOB
        '
        Me.lblPatDOB.AutoSize = True
        Me.lblPatDOB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatDOB.Location = New System.Drawing.Point(15, 123)
        Me.lblPatDOB.Name = "lblPatDOB"
        Me.lblPatDOB.Size = New System.Drawing.Size(69, 13)
        Me.lblPatDOB.TabIndex = 73
        Me.lblPatDOB.Text = "Date of Birth:"
        '
        'txtPatMRN
        '
        Me.txtPatMRN.Location = New System.Drawing.Point(90, 179)
        Me.txtPatMRN.Name = "txtPatMRN"
        Me.txtPatMRN.Size = New System.Drawing.Size(132, 20)
        Me.txtPatMRN.TabIndex = 4
        '
        'lblPatMRN
        '
        Me.lblPatMRN.AutoSize = True
        Me.lblPatMRN.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatMRN.Location = New System.Drawing.Point(49, 182)
        Me.lblPatMRN.Name = "lblPatMRN"
        Me.lblPatMRN.Size = New System.Drawing.Size(35, 13)
        Me.lblPatMRN.TabIndex = 70
        Me.lblPatMRN.Text = "MRN:"
        '
        'txtPatAcctNo
        '
        Me.txtPatAcctNo.Location = New System.Drawing.Point(90, 153)
        Me.txtPatAcctNo.Name = "txtPatAcctNo"
        Me.txtPatAcctNo.Size = New System.Drawing.Size(132, 20)
        Me.txtPatAcctNo.TabIndex = 3
        '
        'lblPatAcctNo
        '
        Me.lblPatAcctNo.AutoSize = True
        Me.lblPatAcctNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatAcctNo.Location = New System.Drawing.Point(24, 156)
        Me.lblPatAcctNo.Name = "lblPatAcctNo"
        Me.lblPatAcctNo.Size = New System.Drawing.Size(60, 13)
        Me.lblPatAcctNo.TabIndex = 67
        Me.lblPatAcctNo.Text = "Account #:"
        '
        'txtPatFirstName
        '
        Me.txtPatFirstName.Location = New System.Drawing.Point(90, 94)
        Me.txtPatFirstName.Name = "txtPatFirstName"
        Me.txtPatFirstName.Size = New System.Drawing.Size(132, 20)
        Me.txtPatFirstName.TabIndex = 1
        '
        'lblPatFirstName
        '
        Me.lblPatFirstName.AutoSize = True
        Me.lblPatFirstName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatFirstName.Location = New System.Drawing.Point(24, 97)
        Me.lblPatFirstName.Name = "lblPatFirstName"
        Me.lblPatFirstName.Size = New System.Drawing.Size(60, 13)
        Me.lblPatFirstName.TabIndex = 64
        Me.lblPatFirstName.Text = "First Name:"
        '
        'txtPatLastName
        '
        Me.txtPatLastName.Location = New System.Drawing.Point(90, 68)
        Me.txtPatLastName.Name = "txtPatLastName"
        Me.txtPatLastName.Size = New System.Drawing.Size(132, 20)
        Me.txtPatLastName.TabIndex = 0
        '
        'lblPatLastName
        '
        Me.lblPatLastName.AutoSize = True
        Me.lblPatLastName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatLastName.Location = New System.Drawing.Point(23, 72)
        Me.lblPatLastName.Name = "lblPatLastName"
        Me.lblPatLastName.Size = New System.Drawing.Size(61, 13)
        Me.lblPatLastName.TabIndex = 62
        Me.lblPatLastName.Text = "Last Name:"
        '
        'picPatient
        '
        Me.picPatient.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPatient.Image = CType(resources.GetObject("picPatient.Image"), System.Drawing.Image)
        Me.picPatient.Location = New System.Drawing.Point(303, 0)
        Me.picPatient.Name = "picPatient"
        Me.picPatient.Size = New System.Drawing.Size(320, 271)
        Me.picPatient.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picPatient.TabIndex = 87
        Me.picPatient.TabStop = False
        Me.picPatient.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Panel1.Controls.Add(Me.lblDOBReq)
        Me.Panel1.Controls.Add(Me.lblFNameReq)
        Me.Panel1.Controls.Add(Me.lblLNameReq)
        Me.Panel1.Controls.Add(Me.picCamera)
        Me.Panel1.Controls.Add(Me.txtPatFirstName)
        Me.Panel1.Controls.Add(Me.udtAdmitDate)
        Me.Panel1.Controls.Add(Me.txtPatAdmitDate)
        Me.Panel1.Controls.Add(Me.udtDOB)
        Me.Panel1.Controls.Add(Me.txtPatDOB)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ToolStrip1)
        Me.Panel1.Controls.Add(Me.txtPatLastName)
        Me.Panel1.Controls.Add(Me.lblPatLastName)
        Me.Panel1.Controls.Add(Me.lblPatFirstName)
        Me.Panel1.Controls.Add(Me.lblPatAcctNo)
        Me.Panel1.Controls.Add(Me.txtPatAcctNo)
        Me.Panel1.Controls.Add(Me.lblPatAdmitDate)
        Me.Panel1.Controls.Add(Me.lblPatMRN)
        Me.Panel1.Controls.Add(Me.txtPatMRN)
        Me.Panel1.Controls.Add(Me.lblPatDOB)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(303, 271)
        Me.Panel1.TabIndex = 90
        '
        'picCamera
        '
        Me.picCamera.Image = CType(resources.GetObject("picCamera.Image"), System.Drawing.Image)
        Me.picCamera.Location = New System.Drawing.Point(239, 209)
        Me.picCamera.Name = "picCamera"
        Me.picCamera.Size = New System.Drawing.Size(58, 50)
        Me.picCamera.TabIndex = 91
        Me.picCamera.TabStop = False
        Me.picCamera.Visible = False
        '
        'txtPatAdmitDate
        '
        Me.txtPatAdmitDate.Location = New System.Drawing.Point(90, 205)
        Me.txtPatAdmitDate.Name = "txtPatAdmitDate"
        Me.txtPatAdmitDate.ReadOnly = True
        Me.txtPatAdmitDate.Size = New System.Drawing.Size(132, 20)
        Me.txtPatAdmitDate.TabIndex = 90
        '
        'txtPatDOB
        '
        Me.txtPatDOB.Location = New System.Drawing.Point(90, 120)
        Me.txtPatDOB.Name = "txtPatDOB"
        Me.txtPatDOB.ReadOnly = True
        Me.txtPatDOB.Size = New System.Drawing.Size(132, 20)
        Me.txtPatDOB.TabIndex = 89
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(12, 248)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(179, 14)
        Me.Label1.TabIndex = 88
        Me.Label1.Text = "( * = required for new patient entry)"
        Me.Label1.Visible = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbtnSave, Me.tsbtnCancel, Me.tsbtnSep1, Me.tsbtnFind, Me.tsbtnClear, Me.tsbtnSep2, Me.tsbtnPhoto, Me.ToolStripSeparator1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(303, 46)
        Me.ToolStrip1.TabIndex = 87
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbtnSave
        '
        Me.tsbtnSave.Enabled = False
        Me.tsbtnSave.Image = CType(resources.GetObject("tsbtnSave.Image"), System.Drawing.Image)
        Me.tsbtnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnSave.Name = "tsbtnSave"
        Me.tsbtnSave.Size = New System.Drawing.Size(35, 43)
        Me.tsbtnSave.Text = "Save"
        Me.tsbtnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsbtnSave.ToolTipText = "Save Photo Assignment to Server"
        '
        'tsbtnCancel
        '
        Me.tsbtnCancel.Image = CType(resources.GetObject("tsbtnCancel.Image"), System.Drawing.Image)
        Me.tsbtnCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCancel.Name = "tsbtnCancel"
        Me.tsbtnCancel.Size = New System.Drawing.Size(47, 43)
        Me.tsbtnCancel.Text = "Cancel"
        Me.tsbtnCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsbtnCancel.ToolTipText = "Cancel and Discard this Photo Assignment"
        '
        'tsbtnSep1
        '
        Me.tsbtnSep1.Name = "tsbtnSep1"
        Me.tsbtnSep1.Size = New System.Drawing.Size(6, 46)
        '
        'tsbtnFind
        '
        Me.tsbtnFind.Image = CType(resources.GetObject("tsbtnFind.Image"), System.Drawing.Image)
        Me.tsbtnFind.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbtnFind.Name = "tsbtnFind"
        Me.tsbtnFind.Size = New System.Drawing.Size(34, 43)
        Me.tsbtnFind.Text = "Find"
        Me.tsbtnFind.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsbtnFind.ToolTipText = "Find Patient Information"
        '
        'tsbtnClear
        '
        Me.tsbtnClear.Image = CType(resources.GetObject("tsbtnClear.Image"), System.Drawing.Image)
        Me.tsbtnClear.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbtnClear.Name = "tsbtnClear"
        Me.tsbtnClear.Size = New System.Drawing.Size(38, 43)
        Me.tsbtnClear.Text = "Clear"
        Me.tsbtnClear.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsbtnClear.ToolTipText = "Clear Patient Information"
        '
        'tsbtnSep2
        '
        Me.tsbtnSep2.Name = "tsbtnSep2"
        Me.tsbtnSep2.Size = New System.Drawing.Size(6, 46)
        '
        'tsbtnPhoto
        '
        Me.tsbtnPhoto.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbtnPhoto.AutoSize = False
        Me.tsbtnPhoto.Image = CType(resources.GetObject("tsbtnPhoto.Image"), System.Drawing.Image)
        Me.tsbtnPhoto.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnPhoto.Name = "tsbtnPhoto"
        Me.tsbtnPhoto.Size = New System.Drawing.Size(71, 43)
        Me.tsbtnPhoto.Text = "Take Photo"
        Me.tsbtnPhoto.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsbtnPhoto.ToolTipText = "Take Photo"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 46)
        '
        'vidPatient
        '
        Me.vidPatient.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.vidPatient.Location = New System.Drawing.Point(303, 0)
        Me.vidPatient.Name = "vidPatient"
        Me.vidPatient.Size = New System.Drawing.Size(320, 271)
        Me.vidPatient.TabIndex = 91
        Me.vidPatient.Text = "VideoSourcePlayer1"
        Me.vidPatient.VideoSource = Nothing
        '
        'frmPhoto
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(623, 271)
        Me.ControlBox = False
        Me.Controls.Add(Me.vidPatient)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.picPatient)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmPhoto"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trace GaltaTec - Patient Photo Assignment"
        CType(Me.udtAdmitDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udtDOB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPatient, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.picCamera, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents udtAdmitDate As RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker
    Friend WithEvents udtDOB As RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker
    Friend WithEvents lblPatAdmitDate As System.Windows.Forms.Label
    Friend WithEvents lblFNameReq As System.Windows.Forms.Label
    Friend WithEvents lblDOBReq As System.Windows.Forms.Label
    Friend WithEvents lblLNameReq As System.Windows.Forms.Label
    Friend WithEvents lblPatDOB As System.Windows.Forms.Label
    Friend WithEvents txtPatMRN As System.Windows.Forms.TextBox
    Friend WithEvents lblPatMRN As System.Windows.Forms.Label
    Friend WithEvents txtPatAcctNo As System.Windows.Forms.TextBox
    Friend WithEvents lblPatAcctNo As System.Windows.Forms.Label
    Friend WithEvents txtPatFirstName As System.Windows.Forms.TextBox
    Friend WithEvents lblPatFirstName As System.Windows.Forms.Label
    Friend WithEvents txtPatLastName As System.Windows.Forms.TextBox
    Friend WithEvents lblPatLastName As System.Windows.Forms.Label
    Friend WithEvents picPatient As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbtnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbtnCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbtnSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbtnFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbtnSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tsbtnClear As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbtnPhoto As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents txtPatDOB As System.Windows.Forms.TextBox
    Friend WithEvents txtPatAdmitDate As System.Windows.Forms.TextBox
    Friend WithEvents picCamera As System.Windows.Forms.PictureBox
    Friend WithEvents vidPatient As AForge.Controls.VideoSourcePlayer
End Class
