<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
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
    Friend WithEvents dtpPatDOB As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtPatInsID As System.Windows.Forms.TextBox
    Friend WithEvents lblPatInsID As System.Windows.Forms.Label
    Friend WithEvents txtPatPayer As System.Windows.Forms.TextBox
    Friend WithEvents lblPatPayer As System.Windows.Forms.Label
    Friend WithEvents lblPatDOB As System.Windows.Forms.Label
    Friend WithEvents txtPatMRN As System.Windows.Forms.TextBox
    Friend WithEvents lblPatMRN As System.Windows.Forms.Label
    Friend WithEvents txtPatAcctNo As System.Windows.Forms.TextBox
    Friend WithEvents lblPatAcctNo As System.Windows.Forms.Label
    Friend WithEvents txtPatFirstName As System.Windows.Forms.TextBox
    Friend WithEvents lblPatFirstName As System.Windows.Forms.Label
    Friend WithEvents txtPatLastName As System.Windows.Forms.TextBox
    Friend WithEvents lblPatLastName As System.Windows.Forms.Label
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdNewSearch As System.Windows.Forms.Button
    Friend WithEvents grpResults As System.Windows.Forms.GroupBox
    Friend WithEvents grpSearch As System.Windows.Forms.GroupBox
    Friend WithEvents txtPatDOB As System.Windows.Forms.TextBox
    Friend WithEvents lvResults As System.Windows.Forms.ListView
    Friend WithEvents chPatName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDOB As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAcctNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAdmitDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents chMRN As System.Windows.Forms.ColumnHeader
    Friend WithEvents ilImages As System.Windows.Forms.ImageList
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearch))
        Me.grpSearch = New System.Windows.Forms.GroupBox()
        Me.txtPatDOB = New System.Windows.Forms.TextBox()
        Me.dtpPatDOB = New System.Windows.Forms.DateTimePicker()
        Me.txtPatInsID = New System.Windows.Forms.TextBox()
        Me.lblPatInsID = New System.Windows.Forms.Label()
        Me.txtPatPayer = New System.Windows.Forms.TextBox()
        Me.lblPatPayer = New System.Windows.Forms.Label()
        Me.lblPatDOB = New System.Windows.Forms.Label()
        Me.txtPatMRN = New System.Windows.Forms.TextBox()
        Me.lblPatMRN = New System.Windows.Forms.Label()
        Me.txtPatAcctNo = New System.Windows.Forms.TextBox()
        Me.lblPatAcctNo = New System.Windows.Forms.Label()
        Me.txtPatFirstName = New System.Windows.Forms.TextBox()
        Me.lblPatFirstName = New System.Windows.Forms.Label()
        Me.txtPatLastName = New System.Windows.Forms.TextBox()
        Me.lblPatLastName = New System.Windows.Forms.Label()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdNewSearch = New System.Windows.Forms.Button()
        Me.grpResults = New System.Windows.Forms.GroupBox()
        Me.lvResults = New System.Windows.Forms.ListView()
        Me.chPatName = New System.Windows.Forms.ColumnHeader()
        Me.chDOB = New System.Windows.Forms.ColumnHeader()
        Me.chAcctNo = New System.Windows.Forms.ColumnHeader()
        Me.chAdmitDate = New System.Windows.Forms.ColumnHeader()
        Me.chMRN = New System.Windows.Forms.ColumnHeader()
        Me.ilImages = New System.Windows.Forms.ImageList(Me.components)
        Me.grpSearch.SuspendLayout()
        Me.grpResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSearch
        '
        Me.grpSearch.Controls.Add(Me.txtPatDOB)
        Me.grpSearch.Controls.Add(Me.dtpPatDOB)
        Me.grpSearch.Controls.Add(Me.txtPatInsID)
        Me.grpSearch.Controls.Add(Me.lblPatInsID)
        Me.grpSearch.Controls.Add(Me.txtPatPayer)
        Me.grpSearch.Controls.Add(Me.lblPatPayer)
        Me.grpSearch.Controls.Add(Me.lblPatDOB)
        Me.grpSearch.Controls.Add(Me.txtPatMRN)
        Me.grpSearch.Controls.Add(Me.lblPatMRN)
        Me.grpSearch.Controls.Add(Me.txtPatAcctNo)
        Me.grpSearch.Controls.Add(Me.lblPatAcctNo)
        Me.grpSearch.Controls.Add(Me.txtPatFirstName)
        Me.grpSearch.Controls.Add(Me.lblPatFirstName)
        Me.grpSearch.Controls.Add(Me.txtPatLastName)
        Me.grpSearch.Controls.Add(Me.lblPatLastName)
        Me.grpSearch.Location = New System.Drawing.Point(16, 16)
        Me.grpSearch.Name = "grpSearch"
        Me.grpSearch.Size = New System.Drawing.Size(488, 144)
        Me.grpSearch.TabIndex = 1
        Me.grpSearch.TabStop = False
        Me.grpSearch.Text = "Search For:"
        '
        'txtPatDOB
        '
        Me.txtPatDOB.Location = New System.Drawing.Point(84, 80)
        Me.txtPatDOB.Name = "txtPatDOB"
        Me.txtPatDOB.Size = New System.Drawing.Size(96, 20)
        Me.txtPatDOB.TabIndex = 4
        '
        'dtpPatDOB
        '
        Me.dtpPatDOB.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpPatDOB.Location = New System.Drawing.Point(82, 80)
        Me.dtpPatDOB.Name = "dtpPatDOB"
        Me.dtpPatDOB.Size = New System.Drawing.Size(116, 20)
        Me.dtpPatDOB.TabIndex = 24
        '
        'txtPatInsID
        '
        Me.txtPatInsID.Location = New System.Drawing.Point(368, 80)
        Me.txtPatInsID.Name = "txtPatInsID"
        Me.txtPatInsID.Size = New System.Drawing.Size(100, 20)
        Me.txtPatInsID.TabIndex = 5
        '
        'lblPatInsID
        '
        Me.lblPatInsID.AutoSize = True
        Me.lblPatInsID.Location = New System.Drawing.Point(296, 84)
        Me.lblPatInsID.Name = "lblPatInsID"
        Me.lblPatInsID.Size = New System.Drawing.Size(71, 13)
        Me.lblPatInsID.TabIndex = 22
        Me.lblPatInsID.Text = "Insurance ID:"
        '
        'txtPatPayer
        '
        Me.txtPatPayer.Location = New System.Drawing.Point(82, 108)
        Me.txtPatPayer.Name = "txtPatPayer"
        Me.txtPatPayer.Size = New System.Drawing.Size(224, 20)
        Me.txtPatPayer.TabIndex = 6
        '
        'lblPatPayer
        '
        Me.lblPatPayer.AutoSize = True
        Me.lblPatPayer.Location = New System.Drawing.Point(46, 112)
        Me.lblPatPayer.Name = "lblPatPayer"
        Me.lblPatPayer.Size = New System.Drawing.Size(37, 13)
        Me.lblPatPayer.TabIndex = 20
        Me.lblPatPayer.Text = "Payer:"
        '
        'lblPatDOB
        '
        Me.lblPatDOB.AutoSize = True
        Me.lblPatDOB.Location = New System.Drawing.Point(12, 84)
        Me.lblPatDOB.Name = "lblPatDOB"
        Me.lblPatDOB.Size = New System.Drawing.Size(69, 13)
        Me.lblPatDOB.TabIndex = 19
        Me.lblPatDOB.Text = "Date of Birth:"
        '
        'txtPatMRN
        '
        Me.txtPatMRN.Location = New System.Drawing.Point(368, 52)
        Me.txtPatMRN.Name = "txtPatMRN"
        Me.txtPatMRN.Size = New System.Drawing.Size(100, 20)
        Me.txtPatMRN.TabIndex = 3
        '
        'lblPatMRN
        '
        Me.lblPatMRN.AutoSize = True
        Me.lblPatMRN.Location = New System.Drawing.Point(332, 56)
        Me.lblPatMRN.Name = "lblPatMRN"
        Me.lblPatMRN.Size = New System.Drawing.Size(35, 13)
        Me.lblPatMRN.TabIndex = 17
        Me.lblPatMRN.Text = "MRN:"
        '
        'txtPatAcctNo
        '
        Me.txtPatAcctNo.Location = New System.Drawing.Point(82, 52)
        Me.txtPatAcctNo.Name = "txtPatAcctNo"
        Me.txtPatAcctNo.Size = New System.Drawing.Size(114, 20)
        Me.txtPatAcctNo.TabIndex = 2
        '
        'lblPatAcctNo
        '
        Me.lblPatAcctNo.AutoSize = True
        Me.lblPatAcctNo.Location = New System.Drawing.Point(22, 56)
        Me.lblPatAcctNo.Name = "lblPatAcctNo"
        Me.lblPatAcctNo.Size = New System.Drawing.Size(60, 13)
        Me.lblPatAcctNo.TabIndex = 15
        Me.lblPatAcctNo.Text = "Account #:"
        '
        'txtPatFirstName
        '
        Me.txtPatFirstName.Location = New System.Drawing.Point(368, 24)
        Me.txtPatFirstName.Name = "txtPatFirstName"
        Me.txtPatFirstName.Size = New System.Drawing.Size(100, 20)
        Me.txtPatFirstName.TabIndex = 1
        '
        'lblPatFirstName
        '
        Me.lblPatFirstName.AutoSize = True
        Me.lblPatFirstName.Location = New System.Drawing.Point(308, 28)
        Me.lblPatFirstName.Name = "lblPatFirstName"
        Me.lblPatFirstName.Size = New System.Drawing.Size(60, 13)
        Me.lblPatFirstName.TabIndex = 13
        Me.lblPatFirstName.Text = "First Name:"
        '
        'txtPatLastName
        '
        Me.txtPatLastName.Location = New System.Drawing.Point(82, 24)
        Me.txtPatLastName.Name = "txtPatLastName"
        Me.txtPatLastName.Size = New System.Drawing.Size(114, 20)
        Me.txtPatLastName.TabIndex = 0
        '
        'lblPatLastName
        '
        Me.lblPatLastName.AutoSize = True
        Me.lblPatLastName.Location = New System.Drawing.Point(22, 28)
        Me.lblPatLastName.Name = "lblPatLastName"
        Me.lblPatLastName.Size = New System.Drawing.Size(61, 13)
        Me.lblPatLastName.TabIndex = 11
        Me.lblPatLastName.Text = "Last Name:"
        '
        'cmdSearch
        '
        Me.cmdSearch.Location = New System.Drawing.Point(344, 176)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(75, 23)
        Me.cmdSearch.TabIndex = 8
        Me.cmdSearch.Text = "Search"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(428, 176)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdNewSearch
        '
        Me.cmdNewSearch.Enabled = False
        Me.cmdNewSearch.Location = New System.Drawing.Point(260, 176)
        Me.cmdNewSearch.Name = "cmdNewSearch"
        Me.cmdNewSearch.Size = New System.Drawing.Size(75, 23)
        Me.cmdNewSearch.TabIndex = 7
        Me.cmdNewSearch.Text = "New Search"
        '
        'grpResults
        '
        Me.grpResults.Controls.Add(Me.lvResults)
        Me.grpResults.Location = New System.Drawing.Point(16, 16)
        Me.grpResults.Name = "grpResults"
        Me.grpResults.Size = New System.Drawing.Size(488, 144)
        Me.grpResults.TabIndex = 5
        Me.grpResults.TabStop = False
        Me.grpResults.Text = "Search Results"
        '
        'lvResults
        '
        Me.lvResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chPatName, Me.chDOB, Me.chAcctNo, Me.chAdmitDate, Me.chMRN})
        Me.lvResults.FullRowSelect = True
        Me.lvResults.GridLines = True
        Me.lvResults.Location = New System.Drawing.Point(12, 24)
        Me.lvResults.MultiSelect = False
        Me.lvResults.Name = "lvResults"
        Me.lvResults.Size = New System.Drawing.Size(468, 108)
        Me.lvResults.SmallImageList = Me.ilImages
        Me.lvResults.TabIndex = 0
        Me.lvResults.UseCompatibleStateImageBehavior = False
        Me.lvResults.View = System.Windows.Forms.View.Details
        '
        'chPatName
        '
        Me.chPatName.Text = "Patient Name"
        Me.chPatName.Width = 113
        '
        'chDOB
        '
        Me.chDOB.Text = "DOB"
        '
        'chAcctNo
        '
        Me.chAcctNo.Text = "Account #"
        Me.chAcctNo.Width = 79
        '
        'chAdmitDate
        '
        Me.chAdmitDate.Text = "Admit Date"
        Me.chAdmitDate.Width = 86
        '
        'chMRN
        '
        Me.chMRN.Text = "MRN"
        Me.chMRN.Width = 84
        '
        'ilImages
        '
        Me.ilImages.ImageStream = CType(resources.GetObject("ilImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ilImages.Images.SetKeyName(0, "")
        '
        'frmSearch
        '
        Me.AcceptButton = Me.cmdSearch
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(516, 209)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdNewSearch)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.grpResults)
        Me.Controls.Add(Me.grpSearch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmSearch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "GaltaTec Patient Search"
        Me.grpSearch.ResumeLayout(False)
        Me.grpSearch.PerformLayout()
        Me.grpResults.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
