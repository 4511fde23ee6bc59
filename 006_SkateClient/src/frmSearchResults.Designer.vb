<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchResults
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearchResults))
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.dgvPatients = New System.Windows.Forms.DataGridView
        Me.chIcon = New System.Windows.Forms.DataGridViewImageColumn
        Me.chButton = New System.Windows.Forms.DataGridViewButtonColumn
        Me.chName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.chDOB = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.chAcctNo = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.chAdmitDate = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.chMRN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.chSite = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgvPatients, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.Color.White
        Me.cmdCancel.Location = New System.Drawing.Point(597, 205)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.dgvPatients)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(666, 183)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Search Results"
        '
        'dgvPatients
        '
        Me.dgvPatients.AllowUserToAddRows = False
        Me.dgvPatients.AllowUserToDeleteRows = False
        Me.dgvPatients.AllowUserToResizeRows = False
        Me.dgvPatients.BackgroundColor = System.Drawing.Color.White
        Me.dgvPatients.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPatients.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.chIcon, Me.chButton, Me.chName, Me.chDOB, Me.chAcctNo, Me.chAdmitDate, Me.chMRN, Me.chSite})
        Me.dgvPatients.Location = New System.Drawing.Point(10, 22)
        Me.dgvPatients.MultiSelect = False
        Me.dgvPatients.Name = "dgvPatients"
        Me.dgvPatients.ReadOnly = True
        Me.dgvPatients.RowHeadersVisible = False
        Me.dgvPatients.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPatients.Size = New System.Drawing.Size(650, 146)
        Me.dgvPatients.TabIndex = 2
        '
        'chIcon
        '
        Me.chIcon.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.chIcon.HeaderText = ""
        Me.chIcon.Name = "chIcon"
        Me.chIcon.ReadOnly = True
        Me.chIcon.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.chIcon.Width = 25
        '
        'chButton
        '
        Me.chButton.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.chButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chButton.HeaderText = ""
        Me.chButton.Name = "chButton"
        Me.chButton.ReadOnly = True
        Me.chButton.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.chButton.Text = "Choose"
        Me.chButton.Width = 60
        '
        'chName
        '
        Me.chName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.chName.HeaderText = "Name"
        Me.chName.Name = "chName"
        Me.chName.ReadOnly = True
        Me.chName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.chName.Width = 110
        '
        'chDOB
        '
        Me.chDOB.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.chDOB.HeaderText = "Date of Birth"
        Me.chDOB.Name = "chDOB"
        Me.chDOB.ReadOnly = True
        Me.chDOB.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.chDOB.Width = 80
        '
        'chAcctNo
        '
        Me.chAcctNo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.chAcctNo.HeaderText = "Account #"
        Me.chAcctNo.Name = "chAcctNo"
        Me.chAcctNo.ReadOnly = True
        Me.chAcctNo.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'chAdmitDate
        '
        Me.chAdmitDate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.chAdmitDate.HeaderText = "Admit Date"
        Me.chAdmitDate.Name = "chAdmitDate"
        Me.chAdmitDate.ReadOnly = True
        Me.chAdmitDate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.chAdmitDate.Width = 80
        '
        'chMRN
        '
        Me.chMRN.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.chMRN.HeaderText = "MRN"
        Me.chMRN.Name = "chMRN"
        Me.chMRN.ReadOnly = True
        Me.chMRN.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.chMRN.Width = 85
        '
        'chSite
        '
        Me.chSite.HeaderText = "Site"
        Me.chSite.Name = "chSite"
        Me.chSite.ReadOnly = True
        '
        'frmSearchResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(690, 236)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSearchResults"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "GaltaTec Search Results"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.dgvPatients, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dgvPatients As System.Windows.Forms.DataGridView
    Friend WithEvents chIcon As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents chButton As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents chName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chDOB As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chAcctNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chAdmitDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chMRN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chSite As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
