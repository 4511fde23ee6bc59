Partial Class frmDialog
    Inherits System.Windows.Forms.Form

    Private mflgPrompting As Boolean = False
    Private mflgClosing As Boolean = False
    Private mflgChecking As Boolean = False
    Private mflgAppendMode As Boolean = False
    Private mflgLoadingDoc As Boolean = False

    Public Sub New()
        InitializeComponent()
        WebSupergoo.ABCpdf8.XSettings.InstallRedistributionLicense("YOUR-ABCPDF-LICENSE-KEY")
        DialogCollection.Forms.Add(Me)
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents tbImageList As System.Windows.Forms.ImageList
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabPatient As System.Windows.Forms.TabPage
    Friend WithEvents tabNotify As System.Windows.Forms.TabPage
    Friend WithEvents tabFax As System.Windows.Forms.TabPage
    Friend WithEvents chkIncludeCover As System.Windows.Forms.CheckBox
    Friend WithEvents gbCoversheet As System.Windows.Forms.GroupBox
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents txtCompany As System.Windows.Forms.TextBox
    Friend WithEvents txtFrom As System.Windows.Forms.TextBox
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents lblFaxNumber As System.Windows.Forms.Label
    Friend WithEvents txtFaxNumber As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbtnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbtnCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbtnSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbtnLogin As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbtnSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbtnHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents msMainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSetting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gbPages As System.Windows.Forms.GroupBox
    Friend WithEvents txtPages As System.Windows.Forms.TextBox
    Friend WithEvents lblPageRange As System.Windows.Forms.Label
    Friend WithEvents lblOr As System.Windows.Forms.Label
    Friend WithEvents chkAllPages As System.Windows.Forms.CheckBox
    Friend WithEvents tvDestCodes As System.Windows.Forms.TreeView
    Friend WithEvents gbDestCodes As System.Windows.Forms.GroupBox
    Friend WithEvents lblFaxInstructions1 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents tscboDocList As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsbtnAppendMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbtnEditDocList As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tslblDocLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tslblOf As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblFaxInstructions2 As System.Windows.Forms.Label
    Friend WithEvents mnuTellUs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cboCSNotes As System.Windows.Forms.ComboBox
    Friend WithEvents lnkCSNotes As System.Windows.Forms.LinkLabel
    Friend WithEvents lblUser As System.Windows.Forms.LinkLabel
    Friend WithEvents tslblDocCount As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlViewer As System.Windows.Forms.Panel
    Friend WithEvents pnlPatient As System.Windows.Forms.Panel
End Class
