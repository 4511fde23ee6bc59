Option Strict Off
Option Explicit On

Imports System.Text
Imports SkateLib
Imports DTI.ImageMan.Twain
Imports AForge.Video.DirectShow
Imports SkateClient.SkateServices
Imports System.Windows.Forms

Partial Public Class frmDialog
    Inherits System.Windows.Forms.Form

#Region "Properties"

    Friend Property AppendMode() As Boolean
        Get
            Return mflgAppendMode
        End Get
        Set(ByVal Value As Boolean)
            mflgAppendMode = Value
        End Set
    End Property

    Friend Property DocumentList() As CaptureDocList
        Get
            Return mobjSkateItem.DocumentList
        End Get
        Set(ByVal Value As CaptureDocList)
            ' The assigned value is not stored. The getter always reads
            ' mobjSkateItem.DocumentList, so assigning this property only redraws the document
            ' combo.
            DisplayDocList()
        End Set
    End Property

    Friend Property CurrentDoc() As CaptureDoc
        Get
            Return mobjCurrentDoc
        End Get
        Set(ByVal Value As CaptureDoc)
            mobjCurrentDoc = Value
            ' The open PDF is closed before the next one loads. Assigning Nothing just leaves the
            ' viewer empty, which the close paths use.
            If (pdfViewer.PDFLoaded = True) Then
                pdfViewer.CloseDocument()
            End If

            If (mobjCurrentDoc Is Nothing = False) Then
                pdfViewer.LoadDocument(mobjCurrentDoc.ImageFilePath)
            End If

        End Set
    End Property

    Friend Property SkateItem() As SkatePackage
        Get
            Return mobjSkateItem
        End Get
        Set(ByVal Value As SkatePackage)
            mobjSkateItem = Value
            If (mobjSkateItem Is Nothing) Then
                Me.DocumentList = Nothing
            Else
                Me.DocumentList = mobjSkateItem.DocumentList
            End If
        End Set
    End Property

    Friend Property SelectedServer() As cServer
        Get
            Return mobjSelectedServer
        End Get
        Set(ByVal pObject As cServer)
            ' Both sides of this And are evaluated even when no server was selected, so
            ' mobjSkateItem must already be set before this property is assigned. The old server's
            ' track number is handed back before a new one is drawn, so switching servers never
            ' holds two numbers.
            If (mobjSelectedServer IsNot Nothing) And (mobjSkateItem.TrackNo > 0) Then
                mobjSelectedServer.TrackNoList.RequeueTrackNo(mobjSkateItem.TrackNo)
            End If

            mobjSelectedServer = pObject
            If (mobjSelectedServer IsNot Nothing) Then
                mobjSkateItem.TrackNo = mobjSelectedServer.TrackNoList.GetNextTrackNo()

                mobjSkateItem.ServerID = mobjSelectedServer.ServerID
                mobjSkateItem.ServerName = mobjSelectedServer.ServerName
                mobjSkateItem.MachineName = mobjSelectedServer.MachineName

                If mobjSelectedServer.TeamList IsNot Nothing Then
                    Me.TeamList = mobjSelectedServer.TeamList
                Else
                    Me.TeamList = Nothing
                End If

                If Not mobjSelectedServer.NotificationList Is Nothing Then
                    Me.NotificationList = mobjSelectedServer.NotificationList
                Else
                    Me.NotificationList = Nothing
                End If

                Me.CustomFields = mobjSelectedServer.CustomFields
                Me.StandardFields = mobjSelectedServer.StandardFields

                ' payer
                cboPatPayer.Items.Clear()
                ' The payer combo is cleared first, so a server without a PayerList leaves it
                ' empty.
                If Not mobjSelectedServer.PayerList Is Nothing Then
                    Dim lcounter As Integer = 0
                    While lcounter <= mobjSelectedServer.PayerList.Count - 1
                        cboPatPayer.Items.Add(mobjSelectedServer.PayerList.Item(lcounter))
                        lcounter = lcounter + 1
                    End While
                End If

            Else
                ' TrackNo goes to 0 with no server, and the toolstrip then shows "(pending)".
                mobjSkateItem.TrackNo = 0

                mobjSkateItem.ServerID = 0
                mobjSkateItem.ServerName = ""
                mobjSkateItem.MachineName = ""
                Me.TeamList = Nothing

                Me.CustomFields = Nothing
                Me.StandardFields = Nothing
            End If

            ' display the trackNo change in the toolstrip
            If mobjSkateItem.TrackNo > 0 Then
                tsbtnTrackNo.Text = "TN: " & mobjSkateItem.TrackNo.ToString()
            Else
                tsbtnTrackNo.Text = "TN: (pending)"
            End If

            ' it could be that we are entering a fax number; that will change the default destination to the server's
            ResolveFaxControls()

        End Set
    End Property

    Friend Property NotificationList() As cNotifyList
        Get
            Return mobjNotifyList
        End Get
        Set(ByVal pList As cNotifyList)
            ' Assigning the list always redraws the tree. Nothing leaves it empty.
            mobjNotifyList = pList
            DisplayNotificationList()
        End Set
    End Property

    Friend Property CustomFields() As cCustomFields
        Get
            Return mobjCustomFields
        End Get
        Set(ByVal Value As cCustomFields)
            ' The old custom field controls are removed before new ones are built, so fields from
            ' a previous server never remain.
            DestroyCustomFieldDisplay()
            mobjCustomFields = Value
            BuildCustomFieldDisplay()
        End Set
    End Property

    Friend Property StandardFields() As cStandardFields
        Get
            Return mobjStandardFields
        End Get
        Set(ByVal Value As cStandardFields)
            mobjStandardFields = Value
            ResolveStandardFieldDisplay()
        End Set
    End Property


    Friend Property TeamList() As cTeamList
        Get
            Return mobjTeamList
        End Get
        Set(ByVal Value As cTeamList)
            Dim lcounter As Integer = 0
            Dim lobjDefaultTeam As cTeam = Nothing
            mobjTeamList = Value
            If mobjTeamList IsNot Nothing Then
                While lcounter <= mobjTeamList.Count - 1
                    If mobjTeamList.Item(lcounter).IsDefault = True Then
                        lobjDefaultTeam = mobjTeamList.Item(lcounter)
                    End If
                    lcounter += 1
                End While
            End If
            ' If no team is flagged IsDefault, SelectedTeam keeps its previous value, including
            ' when the list is Nothing. Callers that need it cleared must set SelectedTeam
            ' themselves, as InitializeDisplay does. If several teams are flagged, the last one
            ' wins.
            If (lobjDefaultTeam Is Nothing = False) Then
                Me.SelectedTeam = lobjDefaultTeam
            End If
        End Set
    End Property

    Friend Property SelectedTeam() As cTeam
        Get
            Return mobjSelectedTeam
        End Get
        Set(ByVal pObject As cTeam)
            mobjSelectedTeam = pObject
            If (mobjSelectedTeam Is Nothing = False) Then
                ' With no team selected, TeamID becomes an empty string rather than keeping the
                ' previous team.
                mobjSkateItem.TeamID = mobjSelectedTeam.TeamID
            Else
                mobjSkateItem.TeamID = ""
            End If

            ' it could be that we are entering a fax number; that will change the default destination to the server's
            ResolveFaxControls()

        End Set
    End Property

    Friend Property ForwardAsFax() As Boolean
        Get
            Return mobjSkateItem.ForwardAsFax
        End Get
        Set(ByVal pflgValue As Boolean)
            mobjSkateItem.ForwardAsFax = pflgValue
            If mobjSkateItem.ForwardAsFax = True Then
                Me.ShowFaxSettings()
                ' TabPages(2) is the third tab. The fax settings dialog is modal, so the tab only
                ' appears after it is dismissed.
                Me.tabMain.TabPages(2).Visible = True
            Else
                Me.tabMain.TabPages(2).Visible = False
            End If

        End Set
    End Property
#End Region

#Region "Methods (Public)"

#Region "UI Methods"
    Public Sub InitializeDialog(ByRef pItem As SkatePackage)
        ' set basics, such as dialog size
        ' assume that at this point, GaltaTec vars have been loaded

        tsbtnSave.Enabled = False
        mainForm.ActivityLapse = 0
        mflgClosing = False

        ' dialog size stuff
        If gobjCurrentUser.LoggedIn Then
            ' Both saved dimensions must be positive. A zero means no size has been recorded yet,
            ' and the designer size is kept.
            If gobjCurrentUser.CaptureDialogHeight > 0 And gobjCurrentUser.CaptureDialogWidth > 0 Then
                Me.Height = gobjCurrentUser.CaptureDialogHeight
                Me.Width = gobjCurrentUser.CaptureDialogWidth
            End If
        End If

        ' This must come before InitializeDisplay. Setting SelectedServer there writes TrackNo,
        ' ServerID and TeamID into mobjSkateItem.
        Me.SkateItem = pItem

        ' sets up items that do not change with a new document
        InitializeDisplay()

        ' pre-flight settings
        If gobjSettings.AppendAutoOn Then
            SetAppendMode(True)
        End If
    End Sub


    Public Sub SetAppendMode(ByVal pState As Boolean)
        ' This only sets the toolbar button's check state. It does not write mflgAppendMode.
        tsbtnAppendMode.Checked = pState
    End Sub

#End Region

#Region "Data Methods"
    Public Sub AddPrintDocument(ByVal pGroupFilePath As String)
        Dim lobjCaptureDoc As CaptureDoc
        Try
            lobjCaptureDoc = New CaptureDoc(pGroupFilePath)

            ' do a quick check to see if the capture worked properly
            If IsPrintJobSuccessful(lobjCaptureDoc) = False Then
                Dim lstrMsg As String = "There was an issue with this GaltaTec capture; " & _
                "return to the application from which the capture was performed, and try it again." & _
                vbCrLf & vbCrLf & "If this problem persists, contact customer support."

                MessageBox.Show(lstrMsg, "GaltaTec Capture Failed", MessageBoxButtons.OK)

                ClearDocFiles(lobjCaptureDoc)
                ' close this form if we aren't adding to the document list, or if there is nothing in it (such as the user just printed one bad doc
                If mflgAppendMode = False Or mobjSkateItem.DocumentList.Count = 0 Then
                    mflgClosing = True
                    Me.Close()
                End If
                Return
            End If

            mobjSkateItem.DocumentList.Add(lobjCaptureDoc)
            ' The newest document is selected. For example, with three documents the index is 2.
            DisplayDocList(mobjSkateItem.DocumentList.Count - 1)

        Catch ex As Exception
            gobjLog.WriteEntry(ex)
        End Try

        ' when a new document is added, that new document's label will automatically be selected. When this occurs, the textchanged routine will fire
        '   here we want to load that latest document so that the user can see what they just printed
        Try
            ' If the CaptureDoc constructor threw, lobjCaptureDoc is still Nothing. This
            ' assignment then only closes the viewer.
            CurrentDoc = lobjCaptureDoc
            Activate()
            Me.BringToFront()

            ' ResolveButtonState(TB_BTN_SAVE) returns True whether or not a user is logged in. The login and
            ' document checks are enforced in Save, not by this button state.
            tsbtnSave.Enabled = ResolveButtonState(TB_BTN_SAVE)

        Catch ex As Exception
            gobjLog.WriteEntry(ex)
        End Try
        txtPatLastName.Focus()
    End Sub

    Public Sub UpdateStatus(ByVal pPageNum As Integer)
        ' Save stays disabled while pages are reported. FinalizeCaptureStatus does not re-enable
        ' it; AddPrintDocument does.
        tsbtnSave.Enabled = False
        mainForm.ActivityLapse = 0

        ' display the status bar
        pnlStatus.Visible = True

        ' check to see if this is the first page
        If pPageNum = 1 Then
            tsbtnSave.Enabled = False
        End If

        lblPage.Text = pPageNum.ToString()

    End Sub

    Public Sub FinalizeCaptureStatus()
        Dim mobjControl As Control = Nothing
        Dim lobjControl As Control = Nothing

        ' The focused patient field is remembered before the status panel is hidden and gets focus
        ' back afterwards. With no field focused, focus goes to last name.
        For Each lobjControl In pnlPatient.Controls
            If lobjControl.Focused = True Then
                mobjControl = lobjControl
                Exit For
            End If
        Next
        mainForm.ActivityLapse = 0
        pnlStatus.Visible = False

        If (mobjControl Is Nothing = False) Then
            mobjControl.Focus()
            mobjControl = Nothing
        Else
            txtPatLastName.Focus()
        End If
    End Sub


    Public Sub InitializeDisplay()
        Dim i As Integer = 0

        Try
            tsbtnLogin.Visible = gobjSettings.CommunalMode
            tsbtnSep4.Visible = gobjSettings.CommunalMode

            tsbtnCancel.Enabled = ResolveButtonState(TB_BTN_CANCEL)
            tsbtnLogin.Enabled = ResolveButtonState(TB_BTN_LOGIN)
            tsbtnHelp.Enabled = ResolveButtonState(TB_BTN_HELP)

            ' load login default so cancel button is accessible
            If gobjCurrentUser.LoggedIn = False Then
                lblUser.Text = "<NOT LOGGED IN>"
                tsbtnLogin.ToolTipText = "Login..."

                pnlPatient.Enabled = False
                ' server list
                Me.SelectedServer = Nothing
                ' team list
                Me.TeamList = Nothing
                Me.SelectedTeam = Nothing
                ' set from box to nothing
                txtFrom.Text = ""

            Else
                tsbtnLogin.ToolTipText = "Change Login..."

                pnlPatient.Enabled = True
                lblComments.Enabled = True
                txtComments.Enabled = True

                lblUser.Text = gobjCurrentUser.RHAName

                ' server list
                Me.SelectedServer = gobjCurrentUser.ServerList.DefaultServer

                ' The custom From text is used only when it is enabled and non-empty. Otherwise
                ' the user's name is used.
                If (gobjCurrentUser.IsFaxFromCustomTextEnabled = True) And (gobjCurrentUser.FaxFromCustomText.Length > 0) Then
                    txtFrom.Text = gobjCurrentUser.FaxFromCustomText
                Else
                    txtFrom.Text = gobjCurrentUser.RHAName
                End If

            End If

            SetPatientViewMode(PatientViewMode.PatientDataEntry)
            SetPatientDisplay(Nothing, PatientDataEntryMode.NewPatient)

            ' This runs after SetPatientViewMode and SetPatientDisplay so the panel ends up
            ' matching the login state, whatever those calls set.
            pnlPatient.Enabled = gobjCurrentUser.LoggedIn
        Catch ex As Exception
            gobjLog.WriteEntry(ex)
        End Try
    End Sub

    Private Sub DisplayDocList(Optional ByVal pSelectedIndex As Integer = 0)
        ' this method loads the fax page name/label, or doc #, if no fax page label has been entered
        ' unchanged by the user if no fax "page name" has been entered

        Dim i As Integer = 0
        Dim lflgPageNameFound As Boolean = False

        ' The flag stays True while the combo is refilled and SelectedIndex is set. It is cleared
        ' at the end even when the Try exits early.
        mflgLoadingDoc = True

        Try
            tscboDocList.Items.Clear()

            ' if no items, nothing to load
            If mobjSkateItem.DocumentList Is Nothing Then Exit Try
            If mobjSkateItem.DocumentList.Count = 0 Then Exit Try

            For i = 0 To mobjSkateItem.DocumentList.Count - 1
                ' An unlabelled document shows its 1-based position. For example, the third one
                ' shows "3".
                If mobjSkateItem.DocumentList.Item(i).DocumentLabel.Length > 0 Then
                    tscboDocList.Items.Add(mobjSkateItem.DocumentList.Item(i).DocumentLabel)
                    lflgPageNameFound = True
                Else
                    tscboDocList.Items.Add((i + 1).ToString)
                End If
            Next

            ' pSelectedIndex must be within 0 to Count - 1. An out-of-range index throws, the
            ' exception is logged, and the width below is not adjusted.
            tscboDocList.SelectedIndex = pSelectedIndex

            ' auto expand the width of the combobox as items are added
            If lflgPageNameFound = True Then
                tscboDocList.Width = 200
            Else
                tscboDocList.Width = 40
            End If

        Catch ex As System.Exception
            gobjLog.WriteEntry(ex)
        End Try

        ' update the page total and count
        Dim totalPages As Integer = mobjSkateItem.DocumentList.TotalPages
        ' For example, this gives "(1 page total)" or "(5 pages total)".
        If totalPages = 1 Then
            Me.tslblTotalPages.Text = String.Format("({0} page total)", totalPages.ToString())
        Else
            Me.tslblTotalPages.Text = String.Format("({0} pages total)", totalPages.ToString())
        End If
        Me.tslblDocCount.Text = mobjSkateItem.DocumentList.Count.ToString()

        mflgLoadingDoc = False
    End Sub

    Private Sub DisplayNotificationList()
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim lobjNode As TreeNode
        Dim lobjChildNode As TreeNode
        Dim lobjNotifyRecip As cNotifyRecip
        Dim lobjSecGrpRecip As cNotifyRecip
        Dim lobjFirstBin As TreeNode = Nothing
        Dim lobjUnsecNode As TreeNode
        Static lobjNodeFont As Font = New Font(tvNotifyList.Font.FontFamily, tvNotifyList.Font.Size, FontStyle.Regular)

        tvNotifyList.Nodes.Clear()

        ' no notification list for this server; leave the tree empty
        If mobjNotifyList Is Nothing Then Return

        For i = 0 To mobjNotifyList.Count - 1
            lobjNotifyRecip = mobjNotifyList.Item(i)
            ' A group shows its member count after its name, for example "Billing   (4)".
            If lobjNotifyRecip.SecGroup.Count > 0 Then
                lobjNode = tvNotifyList.Nodes.Add(lobjNotifyRecip.RecipientName & "   (" & lobjNotifyRecip.SecGroup.Count.ToString & ")")
            Else
                lobjNode = tvNotifyList.Nodes.Add(lobjNotifyRecip.RecipientName)
            End If
            lobjNode.Tag = lobjNotifyRecip

            ' Only type "S" recipients get child nodes. The first such node with members is kept
            ' for the expand/collapse below. Other recipients use the regular font.
            If lobjNotifyRecip.RecipientType = "S" Then
                ' only add if the sec group count > 0
                If lobjNotifyRecip.SecGroup.Count > 0 Then
                    If lobjFirstBin Is Nothing Then
                        lobjFirstBin = lobjNode
                    End If
                    For j = 0 To lobjNotifyRecip.SecGroup.Count - 1
                        lobjSecGrpRecip = lobjNotifyRecip.SecGroup.Item(j)
                        lobjChildNode = lobjNode.Nodes.Add(lobjSecGrpRecip.RecipientName)
                        lobjChildNode.Tag = lobjSecGrpRecip
                        lobjChildNode.NodeFont = lobjNodeFont
                    Next
                End If
            Else
                lobjNode.NodeFont = lobjNodeFont
            End If
        Next

        ' expand the node -> collapse it (mildly annoying/gimmicky thing to  solve the problem of individuals' text
        '  being obscured by a leading group's child count
        ' the first part is to ensure that a node is created, thus removing the possibility of an error when querying for the .Nodes(0) item
        Try
            ' The temporary "test" node is removed by its key. Any error in this cosmetic step is
            ' swallowed so the tree is still shown.
            If lobjFirstBin Is Nothing Then
                lobjFirstBin = tvNotifyList.Nodes.Add("test", "test")
                lobjUnsecNode = lobjFirstBin.Nodes.Add("testchild")
                lobjFirstBin.Expand()
                lobjFirstBin.Collapse()

                tvNotifyList.Nodes.RemoveByKey("test")

            Else
                lobjFirstBin.Expand()
                lobjFirstBin.Collapse()
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#End Region

#Region "Methods (Private)"

    Private Function ResolveButtonState(ByVal tbButtonIndex As Integer) As Boolean
        ' this procedure determines if a particular click of a toolbar button is allowed, based on current system/user settings

        If gobjCurrentUser.LoggedIn = False Then
            Select Case tbButtonIndex
                ' Logged out, only save, cancel, login and help are allowed.
                Case TB_BTN_SAVE, TB_BTN_CANCEL, TB_BTN_LOGIN, TB_BTN_HELP
                    Return True
                Case Else
                    Return False
            End Select
        Else
            ' When logged in, an index not listed falls through and the function returns False,
            ' the Boolean default.
            Select Case tbButtonIndex
                Case TB_BTN_SAVE
                    Return True
                Case TB_BTN_CANCEL
                    Return True
                Case TB_BTN_LOGIN
                    ' When logged in, the login button only stays usable in communal mode, where
                    ' it changes users.
                    Return gobjSettings.CommunalMode
                Case TB_BTN_HELP
                    Return True
            End Select
        End If
    End Function


    Private Sub ShowFaxSettings()
        Dim frmFax As New frmFaxSettings()

        frmFax.InitializeDialog(mobjSkateItem, mobjSelectedServer)
        frmFax.ShowDialog(Me)
        frmFax.Dispose()

    End Sub

    Private Function ConfirmCancel() As Boolean
        Dim lstrMsg As String = ""
        Dim ldlgResult As System.Windows.Forms.DialogResult
        lstrMsg = "Cancellation of this screen will cause the captured image and data entry to be discarded." & vbCrLf & "Do you still wish to cancel?"

        ldlgResult = System.Windows.Forms.MessageBox.Show(lstrMsg, "Confirm Cancel", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        If ldlgResult = System.Windows.Forms.DialogResult.OK Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub Save()
        Dim lobjUpload As UploadPackageDelegate
        Dim lstrMsg As String = ""
        Dim lCounter As Integer = 0
        Dim laryParams() As String
        Dim lstrParams As String = ""

        mainForm.ActivityLapse = 0

        ' check to ensure that the user is logged in
        If gobjCurrentUser.LoggedIn = False Then
            lstrMsg = "You must be logged in to send captures to Trace."
            MessageBox.Show(lstrMsg, "GaltaTec", MessageBoxButtons.OK)
            Exit Sub
        End If

        ' check to ensure that the user is active
        If gobjCurrentUser.Active = False Then
            lstrMsg = "Your Trace credentials have been deactivated. Please contact your Trace administrator to reactivate."
            MessageBox.Show(lstrMsg, "GaltaTec", MessageBoxButtons.OK)
            Exit Sub
        End If

        ' check to see if there are documents; if not, deny them
        If mobjSkateItem.DocumentList.Count = 0 Then
            If AppendMode Then
                lstrMsg = "There are currently no documents listed for this transaction. Append a document before saving, or cancel this transaction to close without saving."
            Else
                lstrMsg = "There are currently no documents listed for this transaction. Turn on Append Mode and append a document before saving, or cancel this transaction to close without saving."
            End If
            MessageBox.Show(lstrMsg, "GaltaTec", MessageBoxButtons.OK)
            Exit Sub
        End If

        ' check to see if the capture window is in patient data entry... should give option to continue saving without updating patient data
        If patientViewType = PatientViewMode.PatientDataEntry Then
            ' The prompt appears only if at least one patient field or the payer has something in
            ' it.
            If Not IsPatientDataEntryEmpty() Then
                lstrMsg = "The GaltaTec capture screen is currently in patient data entry mode. " & _
                "Do you wish to continue without saving any changes?" & vbCrLf & vbCrLf & _
                    "Click ""Yes"" to send to Trace without saving changes." & vbCrLf & vbCrLf & _
                    "Click ""No"" to return to the capture form and save changes."
                If MessageBox.Show(lstrMsg, "Save Changes?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Exit Sub
                End If
            End If
        End If


        ' if indexing is required (not optional), throw an error if a patient has not been defined
        If gobjCurrentUser.IsPatientIndexingRequired = True Then
            ' Count < 1 rejects a capture with no indexed patient only when indexing is required.
            If mobjSkateItem.PatientList.Count < 1 Then
                lstrMsg = "At least one patient must be indexed to this capture. Please add a patient and fill in all required fields " & _
                    "before sending to Trace."
                MessageBox.Show(lstrMsg, "Patient Indexing Required", MessageBoxButtons.OK)
                Exit Sub
            End If
        End If

        ' resolve the fax settings
        If ResolveFaxSettings() = False Then
            Exit Sub
        End If

        ' validate the manual fax numbers 
        If ValidateManualFaxNumberList(txtFaxNumber.Text, True) = False Then
            Exit Sub
        End If

        ' check the manual fax numbers against the blacklist
        If CheckBlacklistNumbers(txtFaxNumber.Text, mobjSelectedServer.BlackList, True) = False Then
            Exit Sub
        End If

        ' now ensure the fax delivery command are ok with the user
        If ConfirmFaxDestinationsWithUser() = False Then
            Exit Sub
        End If

        ' set notification recipients
        ResolveNotificationRecipients()

        ' set patient info on pkg, etc
        AddPatientListToUploadPackage()

        mobjSkateItem.RHAID = gobjCurrentUser.RHAID
        mobjSkateItem.RHAName = gobjCurrentUser.RHAName

        ' save the entire shebang
        mobjSkateItem.Save()

        ' encrypt the files so that they can be sent across the internet; this keeps them from being read by the public
        For lCounter = 0 To mobjSkateItem.DocumentList.Count - 1
            EncryptFile(mobjSkateItem.DocumentList.Item(lCounter).PackageFilePath)
        Next

        ' now that we have closed the package and released the file lock, send the package to the upload queue
        For lCounter = 0 To mobjSkateItem.DocumentList.Count - 1
            ' BeginInvoke returns at once. Each upload runs on a thread-pool thread while this
            ' form closes, so nothing after this point can depend on an upload having finished.
            lobjUpload = AddressOf UploadPackage
            lobjUpload.BeginInvoke(mobjSkateItem.DocumentList.Item(lCounter).PackageFilePath, False, Nothing, Nothing)
        Next

        ' set the close flag so that appending mode doesn't ask if the user is certain that they want to close
        mflgClosing = True
        ' Closing the viewer here means it no longer has the current PDF open when cleanup runs.
        CurrentDoc = Nothing

        ' this should be done in a saved event, would be much better
        CleanUpBeforeClosing(False)

        Me.Close()
        Me.Dispose(True)

    End Sub


    ''' <summary>
    ''' Only these five text boxes and the payer choice are checked. Any non-empty one counts as
    ''' pending entry.
    ''' </summary>
    Private Function IsPatientDataEntryEmpty() As Boolean
        If String.IsNullOrEmpty(txtPatLastName.Text) = False Then Return False
        If String.IsNullOrEmpty(txtPatFirstName.Text) = False Then Return False
        If String.IsNullOrEmpty(txtPatAcctNo.Text) = False Then Return False
        If String.IsNullOrEmpty(txtPatMRN.Text) = False Then Return False
        If String.IsNullOrEmpty(txtPatInsID.Text) = False Then Return False
        If cboPatPayer.SelectedIndex > -1 Then Return False

        Return True
    End Function

    Private Function GetUserSystemInfo() As String
        Dim lsbOutput As New Text.StringBuilder(200)
        Dim lCounter As Integer = 0
        Dim lobjGroupCap As CaptureDoc
        Dim lintOsVersion As Integer = 0
        Try
            lsbOutput.Append("User Name: " & gobjCurrentUser.RHAName)
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append("User ID: " & gobjCurrentUser.RHAID)
            lsbOutput.Append(vbCrLf)
            ' If SelectedServer is Nothing this line throws. The lines already built are still
            ' returned, and the rest is lost.
            lsbOutput.Append("Server ID: " & Me.SelectedServer.ServerID.ToString())
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append("OS Version: " & GetOSVersionLiteral())
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append("GaltaTec Version: " & Application.ProductVersion)
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append("Memory:")
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append(vbTab & "Total Physical: " & GetSystemMemory(MEMORY_PHYSICALTOTAL).ToString)
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append(vbTab & "Available Physical: " & GetSystemMemory(MEMORY_PHYSICALAVAILABLE).ToString)
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append(vbTab & "Total Virtual: " & GetSystemMemory(MEMORY_VIRTUALTOTAL).ToString)
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append(vbTab & "Available Virtual: " & GetSystemMemory(MEMORY_VIRTUALAVAILABLE).ToString)
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append("Last Profile Update: ")
            If ValidDate(gdtDateUserPolled) Then
                lsbOutput.Append(gdtDateUserPolled.ToString)
            End If
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append("Communal Mode: " & gobjSettings.CommunalMode.ToString)
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append("Append Mode: " & mflgAppendMode.ToString)
            lsbOutput.Append(vbCrLf)

            lsbOutput.Append("Attached Devices:")
            lsbOutput.Append(vbCrLf)
            lsbOutput.Append(GetAttachedDeviceList())
            lsbOutput.Append(vbCrLf)

        Catch ex As Exception
            gobjLog.WriteEntry(ex)
        End Try
        Return lsbOutput.ToString
    End Function

    Private Function GetAttachedDeviceList() As String

        Dim lintOsVersion As Integer = GetOSVersion()
        Dim lsbDevice As New StringBuilder(200)

        'get a list of all the imaging devices connected to this machine; as each driver is coebbled together individually, this is necessary
        '   without this data it is difficult to tell if the problem is unique to a device, or two devices, or all devices from a particular driver
        '   provider (OEM)

        Try
            ' Each device enumeration has its own Try, so a failure listing cameras still lets the
            ' TWAIN sources be listed.
            Dim lobjCameraList As New FilterInfoCollection(FilterCategory.VideoInputDevice)
            For Each myCameraFilter As FilterInfo In lobjCameraList
                lsbDevice.Append(vbTab & myCameraFilter.Name)
                lsbDevice.Append(vbCrLf)
            Next
        Catch ex As Exception
            gobjLog.WriteEntry(ex)
        End Try

        ' now, any TWAIN devices
        Try
            For Each lobjTWAINDevice As Identity In gobjTwain.Sources
                lsbDevice.Append(vbTab & lobjTWAINDevice.ProductName)
                lsbDevice.Append(vbCrLf)
            Next
        Catch ex As Exception
            gobjLog.WriteEntry(ex)
        End Try

        Return lsbDevice.ToString

    End Function

    Private Sub Cancel()
        ' in case the user ever messed up the date (which shouldn't happen anymore), don't let it block the cancel operation
        On Error Resume Next
        mainForm.ActivityLapse = 0

        If ConfirmCancel() = True Then
            CurrentDoc = Nothing
            CleanUpBeforeClosing(True)
            Me.Close()
            Me.Dispose(True)
        Else
            ' The flag is reset so a later user close still prompts.
            mflgClosing = False
        End If

    End Sub

    Private Sub CleanUpBeforeClosing(ByVal pCanceling As Boolean)
        ' in case the user ever messed up the date (which shouldn't happen anymore), don't let it block the cancel operation
        On Error Resume Next
        ' Only a cancel returns the track number to the server and deletes the package files.
        If pCanceling Then
            If (mobjSkateItem.TrackNo > 0) Then
                mobjSelectedServer.TrackNoList.RequeueTrackNo(mobjSkateItem.TrackNo)
            End If
            ClearPackageFiles(mobjSkateItem)
        End If
        If gobjDiagForm Is Nothing = False Then
            ' The global is cleared only when it points at this instance, so closing some other
            ' dialog leaves it alone.
            If Me Is gobjDiagForm Then
                gobjDiagForm.SetAppendMode(False)
                gobjDiagForm = Nothing
            End If
        End If
    End Sub

    Private Sub Login()
        Dim lobjActData As cActivationData
        Dim lobjTempUser As cUser
        mainForm.ActivityLapse = 0
        lobjActData = GetLogin()
        If lobjActData.Cancelled = True Then Exit Sub
        ' A first login just signs in. Otherwise the current user is switched through ChangeLogin.
        If gobjCurrentUser.LoggedIn = False Then
            gobjCurrentUser.Login(lobjActData)
            InitializeDisplay()
        Else

            ' requeue the tracking number if it was in use; otherwise, ASCN will increment
            If (mobjSelectedServer Is Nothing = False) Then
                If mobjSkateItem.TrackNo > 0 Then
                    mobjSelectedServer.TrackNoList.RequeueTrackNo(mobjSkateItem.TrackNo)
                    mobjSkateItem.TrackNo = 0
                End If
            End If

            ' logs out the current user, sets to the new user
            lobjTempUser = gobjCurrentUser.ChangeLogin(lobjActData)

            ' check to see if the login is cool; if so, re-initialize the dialog for the new user
            If (lobjTempUser Is Nothing = False) Then
                ' The global user and the main form's user are both replaced so they stay in step.
                gobjCurrentUser = lobjTempUser
                mainForm.CurrentUser = lobjTempUser
                gobjCurrentUser.ChangedLogin()
                InitializeDisplay()
            End If
        End If
    End Sub

#End Region

#Region "Children"

#Region "Triggers"

    Private Sub frmDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The form is removed from DialogCollection on every close attempt that reaches this
        ' event.
        DialogCollection.Forms.Remove(Me)
    End Sub

    Private Sub frmDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim lflgOk As Boolean = True

        ' mflgClosing is True when code already did its own cleanup before calling Close. Only a
        ' user close (the X button) prompts here. Other close reasons, such as a Windows shutdown,
        ' close without cleanup.
        If mflgClosing = False Then
            ' closing. Did the caller call .close manually, or did the user click the 'x'?
            If e.CloseReason = Windows.Forms.CloseReason.UserClosing Then
                ' ask the user
                If ConfirmCancel() = True Then
                    CurrentDoc = Nothing
                    CleanUpBeforeClosing(True)
                Else
                    lflgOk = False
                    mflgClosing = False
                    e.Cancel = True
                End If
            End If
        End If
        ' The size is saved on every close except one the user declined.
        If lflgOk = True Then
            RecordDialogSize()

        End If
    End Sub

    Private Sub RecordDialogSize()
        If gobjCurrentUser Is Nothing = True Then Exit Sub
        If gobjCurrentUser.LoggedIn = False Then Exit Sub

        ' A size below MinimumSize is not saved, so the next open never restores an unusable
        ' window.
        If Me.Height < Me.MinimumSize.Height Or Me.Width < Me.MinimumSize.Width Then
            ' it's too small; set for valid (user broke it dialog)
            Exit Sub
        End If

        Try
            gobjCurrentUser.CaptureDialogWidth = Me.Width
            gobjCurrentUser.CaptureDialogHeight = Me.Height
            gobjCurrentUser.Save() ' good choice here if we have second thoughts about saving immediately
        Catch ex As Exception
            gobjLog.WriteEntry(ex)
        End Try
    End Sub
#End Region

    Private Sub frmDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If Me.ConfirmCancel() = True Then
                ' The flag is set before Close so FormClosing does not ask the same question a
                ' second time.
                mflgClosing = True
                CurrentDoc = Nothing
                CleanUpBeforeClosing(True)
                Me.Close()
            End If
        End If
    End Sub

    Private Function Search(searchPatient As Patient) As Patient

        ' this routine handles the patient search for the dialog
        Dim lobjSelectedPatient As Patient
        Dim lobjSearchResults As Patients
        Dim lobjResultsForm As frmSearchResults = Nothing
        Dim lstrMsg As String = ""

        ' logged in?
        If gobjSettings.CommunalMode = True Then
            ' login first
            If gobjCurrentUser.LoggedIn = False Then
                Login()
            End If

            ' The login prompt may have been cancelled, so the state is checked again.
            If gobjCurrentUser.LoggedIn = False Then
                ' chose not to login
                Return Nothing
            End If
        End If

        ' is the person active?
        If gobjCurrentUser.Active = False Then
            lstrMsg = "Your Trace credentials have been deactivated. Please contact your Trace administrator to reactivate."
            MessageBox.Show(lstrMsg, "GaltaTec", MessageBoxButtons.OK)
            Return Nothing
        End If

        ' check to see if the search criteria has been entered
        If VerifyCriteria(searchPatient) = False Then
            ' need to tell the user that you must enter information to retrieve information
            mflgPrompting = True
            lstrMsg = "You must first enter " &
                      "search criteria."
            MessageBox.Show(Me, lstrMsg, "GaltaTec", MessageBoxButtons.OK, MessageBoxIcon.Information)
            mflgPrompting = False
            Return Nothing
        Else
            ' search

            ' setting the server ID in case this is communal mode
            searchPatient.ServerID = mobjSelectedServer.ServerID
            searchPatient.RHAID = gobjCurrentUser.RHAID

            lobjSearchResults = GetSearchResults(searchPatient)

            If lobjSearchResults Is Nothing Then
                mflgPrompting = True
                lstrMsg = "The patient search could not be completed. Please try again."
                MessageBox.Show(Me, lstrMsg, "GaltaTec", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                mflgPrompting = False
                Return Nothing
            End If

            ' No match or a cancelled pick list returns Nothing. More than one match shows the
            ' pick list, and exactly one match is used directly.
            If lobjSearchResults.Count = 0 Then
                ' nothing was returned
                ' need to tell the user that you must enter information to retrieve information
                mflgPrompting = True
                lstrMsg = "Your search did not match any patients."
                MessageBox.Show(Me, lstrMsg, "GaltaTec", MessageBoxButtons.OK, MessageBoxIcon.Information)
                mflgPrompting = False
                Return Nothing
            ElseIf lobjSearchResults.Count > 1 Then
                ' too many results; show pick list
                lobjResultsForm = New frmSearchResults
                Try
                    lobjResultsForm.Initialize(lobjSearchResults)
                    lobjResultsForm.ShowDialog(Me)
                    If lobjResultsForm.Canceled Then
                        Return Nothing
                    Else
                        lobjSelectedPatient = lobjResultsForm.SelectedPatient
                    End If
                Finally
                    lobjResultsForm.Dispose()
                End Try
            Else
                ' exactly one result was returned
                lobjSelectedPatient = lobjSearchResults.Item(0)
            End If
            Return lobjSelectedPatient
        End If
    End Function

    Private Function VerifyCriteria(pSearch As Patient) As Boolean

        ' check to see if the seeker has entered criteria
        Dim lflgFound As Boolean = False
        Dim lstrMsg As String = ""

        lflgFound = lflgFound Or (pSearch.LastName.Length > 0) ' lname
        lflgFound = lflgFound Or (pSearch.FirstName.Length > 0) ' fname
        lflgFound = lflgFound Or (pSearch.AccountNumber.Length > 0) ' acct no
        lflgFound = lflgFound Or (pSearch.MRN.Length > 0) ' mr no
        ' DOB counts as criteria only when ValidDate accepts it. The text fields count when they
        ' are non-empty.
        lflgFound = lflgFound Or (ValidDate(pSearch.DOB)) ' dob
        lflgFound = lflgFound Or (pSearch.InsuranceID.Length > 0) ' ins id
        Return lflgFound
    End Function

    Private Function GetSearchResults(ByRef pSearch As Patient) As Patients

        ' if this is the correct web service, get patients that match the crtieria
        Dim lstrResponse As String = ""
        Dim lstrParams As String = ""
        Dim lobjResults As Patients
        Dim lflgOk As Boolean = False
        Dim lobjSkateServices As SkateServices.SkateServices
        Dim lobjResponseHeader As SkateServices.SKInfoHeader
        Dim lflgLoggingOn As Boolean = False
        Dim lobjLogField As LoggerFieldValues

        ' get web service
        Try
            lobjSkateServices = ResolveWebService(gobjCurrentUser.RHAID)

            ' The request XML is encrypted here into lstrParams, and encrypted a second time
            ' inline for the call.
            lstrParams = Encrypt(pSearch.GetXMLOutput)
            ' Both the request XML and the response go through Encrypt and Decrypt around the web
            ' service call.
            lstrResponse = Decrypt(lobjSkateServices.SearchPatients(Encrypt(pSearch.GetXMLOutput)))

            lobjResults = New Patients
            ' On success, the list holds whatever patients the decrypted XML contains, which may
            ' be none.
            lobjResults.LoadXML(lstrResponse)
        Catch ex As Exception
            ' Any failure yields Nothing, so the caller reports that the search could not be
            ' completed. The error is logged only when gflgLoggingOn is set.
            lobjResults = Nothing
            If gflgLoggingOn = True Then
                gobjLog.WriteEntry(ex)
            End If
        End Try

        Return lobjResults

        ' return list of patients
    End Function

#End Region

End Class
