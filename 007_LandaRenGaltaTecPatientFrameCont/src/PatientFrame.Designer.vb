<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PatientFrame
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PatientFrame))
        Me.lblLastName = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblDOB = New System.Windows.Forms.Label()
        Me.lblAcctNo = New System.Windows.Forms.Label()
        Me.lnkDelete = New System.Windows.Forms.LinkLabel()
        Me.lnkEdit = New System.Windows.Forms.LinkLabel()
        Me.lnkView = New System.Windows.Forms.LinkLabel()
        Me.lblFirstName = New System.Windows.Forms.Label()
        Me.lblMRN = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblSite = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblLastName
        '
        Me.lblLastName.AutoSize = True
        Me.lblLastName.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastName.Location = New System.Drawing.Point(10, 6)
        Me.lblLastName.Name = "lblLastName"
        Me.lblLastName.Size = New System.Drawing.Size(77, 18)
        Me.lblLastName.TabIndex = 0
        Me.lblLastName.Text = "Sampleton,"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Born:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Acct:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 16)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "MRN:"
        '
        'lblDOB
        '
        Me.lblDOB.AutoSize = True
        Me.lblDOB.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDOB.Location = New System.Drawing.Point(78, 27)
        Me.lblDOB.Name = "lblDOB"
        Me.lblDOB.Size = New System.Drawing.Size(82, 16)
        Me.lblDOB.TabIndex = 4
        Me.lblDOB.Text = "18-Mar-1958"
        '
        'lblAcctNo
        '
        Me.lblAcctNo.AutoSize = True
        Me.lblAcctNo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAcctNo.Location = New System.Drawing.Point(78, 42)
        Me.lblAcctNo.Name = "lblAcctNo"
        Me.lblAcctNo.Size = New System.Drawing.Size(57, 16)
        Me.lblAcctNo.TabIndex = 5
        Me.lblAcctNo.Text = "1234567"
        '
        'lnkDelete
        '
        Me.lnkDelete.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkDelete.Image = CType(resources.GetObject("lnkDelete.Image"), System.Drawing.Image)
        Me.lnkDelete.Location = New System.Drawing.Point(228, 4)
        Me.lnkDelete.Name = "lnkDelete"
        Me.lnkDelete.Size = New System.Drawing.Size(23, 23)
        Me.lnkDelete.TabIndex = 7
        Me.lnkDelete.Tag = ""
        '
        'lnkEdit
        '
        Me.lnkEdit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkEdit.Image = CType(resources.GetObject("lnkEdit.Image"), System.Drawing.Image)
        Me.lnkEdit.Location = New System.Drawing.Point(251, 4)
        Me.lnkEdit.Name = "lnkEdit"
        Me.lnkEdit.Size = New System.Drawing.Size(23, 23)
        Me.lnkEdit.TabIndex = 8
        Me.lnkEdit.Tag = ""
        '
        'lnkView
        '
        Me.lnkView.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkView.Image = CType(resources.GetObject("lnkView.Image"), System.Drawing.Image)
        Me.lnkView.Location = New System.Drawing.Point(251, 4)
        Me.lnkView.Name = "lnkView"
        Me.lnkView.Size = New System.Drawing.Size(23, 23)
        Me.lnkView.TabIndex = 9
        Me.lnkView.Visible = False
        '
        'lblFirstName
        '
        Me.lblFirstName.AutoSize = True
        Me.lblFirstName.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFirstName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFirstName.Location = New System.Drawing.Point(82, 6)
        Me.lblFirstName.Name = "lblFirstName"
        Me.lblFirstName.Size = New System.Drawing.Size(38, 18)
        Me.lblFirstName.TabIndex = 10
        Me.lblFirstName.Text = "Pat"
        '
        'lblMRN
        '
        Me.lblMRN.AutoSize = True
        Me.lblMRN.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMRN.Location = New System.Drawing.Point(78, 57)
        Me.lblMRN.Name = "lblMRN"
        Me.lblMRN.Size = New System.Drawing.Size(97, 16)
        Me.lblMRN.TabIndex = 11
        Me.lblMRN.Text = "MRN125987643"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(14, 73)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 16)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Site:"
        '
        'lblSite
        '
        Me.lblSite.AutoSize = True
        Me.lblSite.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSite.Location = New System.Drawing.Point(78, 73)
        Me.lblSite.Name = "lblSite"
        Me.lblSite.Size = New System.Drawing.Size(72, 16)
        Me.lblSite.TabIndex = 13
        Me.lblSite.Text = "H09001001"
        '
        'PatientFrame
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.lnkEdit)
        Me.Controls.Add(Me.lnkView)
        Me.Controls.Add(Me.lblSite)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblMRN)
        Me.Controls.Add(Me.lblFirstName)
        Me.Controls.Add(Me.lnkDelete)
        Me.Controls.Add(Me.lblAcctNo)
        Me.Controls.Add(Me.lblDOB)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblLastName)
        Me.Name = "PatientFrame"
        Me.Size = New System.Drawing.Size(282, 95)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLastName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblDOB As System.Windows.Forms.Label
    Friend WithEvents lblAcctNo As System.Windows.Forms.Label
    Friend WithEvents lnkDelete As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkEdit As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkView As System.Windows.Forms.LinkLabel
    Friend WithEvents lblFirstName As System.Windows.Forms.Label
    Friend WithEvents lblMRN As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblSite As System.Windows.Forms.Label

End Class
