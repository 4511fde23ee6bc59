<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScanDuplexPref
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
    Friend WithEvents optDuplexEnabled As System.Windows.Forms.RadioButton
    Friend WithEvents optDuplexDisabled As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.optDuplexEnabled = New System.Windows.Forms.RadioButton
        Me.optDuplexDisabled = New System.Windows.Forms.RadioButton
        Me.cmdOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'optDuplexEnabled
        '
        Me.optDuplexEnabled.AutoSize = True
        Me.optDuplexEnabled.Location = New System.Drawing.Point(25, 66)
        Me.optDuplexEnabled.Name = "optDuplexEnabled"
        Me.optDuplexEnabled.Size = New System.Drawing.Size(183, 17)
        Me.optDuplexEnabled.TabIndex = 21
        Me.optDuplexEnabled.Text = "Duplex Enabled (scan both sides)"
        Me.optDuplexEnabled.UseVisualStyleBackColor = True
        '
        'optDuplexDisabled
        '
        Me.optDuplexDisabled.AutoSize = True
        Me.optDuplexDisabled.Checked = True
        Me.optDuplexDisabled.Location = New System.Drawing.Point(25, 36)
        Me.optDuplexDisabled.Name = "optDuplexDisabled"
        Me.optDuplexDisabled.Size = New System.Drawing.Size(175, 17)
        Me.optDuplexDisabled.TabIndex = 20
        Me.optDuplexDisabled.TabStop = True
        Me.optDuplexDisabled.Text = "Duplex disabled (scan one side)"
        Me.optDuplexDisabled.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdOK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.Color.White
        Me.cmdOK.Location = New System.Drawing.Point(282, 111)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 22
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'frmScanDuplexPref
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(369, 146)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.optDuplexEnabled)
        Me.Controls.Add(Me.optDuplexDisabled)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmScanDuplexPref"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GaltaTec Scan - Duplex Preference"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
