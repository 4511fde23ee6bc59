' Provides the dialog's document-navigation and patient-indexing behavior: choosing, relabeling
' and removing captured documents, picking cover-sheet notes, and entering, searching, editing and
' deleting patients. Patient entry uses two panels that SetPatientViewMode swaps.
' SetPatientDisplay loads a Patient into the controls and records the entry mode in
' mPatientDataEntryType and the patient in currPatient. GetPatientFromDataEntryPanel later reads
' that mode to decide whether to update currPatient, build a new Patient or build a
' search-criteria object. Custom fields are paired by position between mobjCustomFields, which
' holds the controls, and each Patient's CustomFields, so both lists must stay in the same order.
Imports SkateLib
Imports SkateClient.basMain
Imports SkateClient.basUtilities
Imports System.Collections.ObjectModel
Imports System.IO
Imports Gnostice.PDFOne
Imports RenbeTra.SmartFieldPackEditor.DateTimePack
Imports LandaRen.GaltaTec
'**************************************************************************************************
'*  frmDialog (documents and patients)
'*      This file contains subrutines that handle all operation related to the captured document
'*      list and the patient frames list.
'**************************************************************************************************

Partial Public Class frmDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decides how GetPatientFromDataEntryPanel builds its result and which of cmdSearch and
    ''' cmdChange SetPatientDisplay shows. EditPatient and SearchResultPatient write into
    ''' currPatient, while NewPatient and SearchPatient create a fresh Patient.
    ''' </summary>
    Private Enum PatientDataEntryMode
        NewPatient = 0
        EditPatient = 1
        SearchPatient = 2
        SearchResultPatient = 3
    End Enum

    ''' <summary>
    ''' Chooses which of pnlPatientList and pnlPatient fills the patient tab; SetPatientViewMode
    ''' stores the value in patientViewType.
    ''' </summary>
    Private Enum PatientViewMode
        PatientList = 0
        PatientDataEntry = 1
    End Enum

    ''' <summary>
    ''' Keeps a two-level destination tree consistent: a parent's check spreads to its children, and
    ''' a parent is checked only while every child is checked.
    ''' </summary>
    Private Sub tvDestCodes_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
        Handles tvDestCodes.AfterCheck

        Dim myNode As TreeNode
        Dim blnChecked As Boolean = False

        ' Setting Checked on another node inside this handler raises AfterCheck again.
        ' mflgChecking makes those nested events return at once, so they do not recompute the tree
        ' or recurse.
        If mflgChecking Then Exit Sub
        mflgChecking = True

        'if the parent is empty, a parent node was clicked.  iterate through all
        'child nodes and set the check to the state of the clicked node
        If e.Node.Parent Is Nothing Then
            ' Checking a parent checks all of its children, and unchecking it clears them all.
            For Each myNode In e.Node.Nodes
                myNode.Checked = e.Node.Checked
            Next
        Else
            'if the child node is checked, the parent node is checked only when
            'all of its child nodes are checked, otherwise, the parent node is not checked
            If e.Node.Checked Then
                ' Example: a parent has three children and two are checked. Checking the third
                ' leaves no unchecked sibling, so the parent becomes checked. Unchecking any child
                ' always unchecks the parent.
                blnChecked = True
                For Each myNode In e.Node.Parent.Nodes
                    If Not myNode.Checked Then blnChecked = False
                Next
                e.Node.Parent.Checked = blnChecked
            Else
                e.Node.Parent.Checked = False
            End If
        End If
        mflgChecking = False
    End Sub

    Private Sub tscboDocList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tscboDocList.SelectedIndexChanged

        ' mflgLoadingDoc suppresses this handler while the document list is being loaded, so
        ' intermediate selections do not change CurrentDoc.
        If mflgLoadingDoc = True Then Exit Sub

        Try
            ' A combo position is used directly as a DocumentList index, so the combo items must
            ' be in DocumentList order. An index of -1 (no selection) clears CurrentDoc instead of
            ' indexing.
            If tscboDocList.SelectedIndex = -1 Then
                CurrentDoc = Nothing
            Else
                CurrentDoc = mobjSkateItem.DocumentList.Item(tscboDocList.SelectedIndex)
            End If
        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try
    End Sub


    Private Sub tsbtnAppendMode_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles tsbtnAppendMode.CheckedChanged
        ' Only one dialog holds append mode at a time. Turning it on here switches it off on the
        ' dialog recorded in gobjDiagForm, then records this dialog there.
        If tsbtnAppendMode.Checked Then
            If gobjDiagForm IsNot Nothing Then
                ' The identity check keeps this form from calling SetAppendMode on itself.
                If Not Me Is gobjDiagForm Then
                    gobjDiagForm.SetAppendMode(False)
                End If
            End If
            AppendMode = True
            gobjDiagForm = Me
            tsbtnAppendMode.ToolTipText = "Turn Off Append Mode"
        Else
            AppendMode = False
            tsbtnAppendMode.ToolTipText = "Turn On Append Mode"
        End If

        ' Whichever branch ran, AppendMode finally mirrors the button's checked state.
        AppendMode = tsbtnAppendMode.Checked
    End Sub

    Private Sub mnuTellUs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTellUs.Click
        Call ShowTellUs(sender, e)
    End Sub

    Private Sub cboCSNotes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cboCSNotes.SelectedIndexChanged

        Dim objNote As cNote

        ' The combo index is used directly as an index into CoversheetNotes, which relies on
        ' lnkCSNotes_LinkClicked filling the combo in collection order. An out-of-range index,
        ' such as -1, is logged rather than raised.
        Try
            objNote = SelectedServer.CoversheetNotes.Item(cboCSNotes.SelectedIndex)
            txtMessage.Text = objNote.Body
            txtSubject.Text = objNote.Subject
        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

    End Sub

    Private Sub lnkCSNotes_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
        Handles lnkCSNotes.LinkClicked
        Dim myForm As New frmCSNotes
        Dim i As Integer = 0

        ' The notes editor works on the server's own CoversheetNotes collection and is shown
        ' modally.
        myForm.Initialize(mobjSelectedServer.CoversheetNotes)
        myForm.ShowDialog(Me)

        ' The combo is rebuilt only when the editor reports changes, again in collection order, so
        ' combo positions keep matching collection indexes.
        If myForm.NotesChanged Then
            cboCSNotes.Items.Clear()
            For i = 0 To mobjSelectedServer.CoversheetNotes.Count - 1
                cboCSNotes.Items.Add(mobjSelectedServer.CoversheetNotes.Item(i).Subject)
            Next
        End If
    End Sub


    Private Sub txtMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMessage.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.A Then
            ' The modifiers must equal Control exactly, so Ctrl+A selects all text but
            ' Ctrl+Shift+A does not.
            If CBool(e.Modifiers = System.Windows.Forms.Keys.Control) Then
                txtMessage.SelectAll()
            End If
        End If
    End Sub

    Private Sub tabMain_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabMain.SelectedIndexChanged
        Dim tabName As String
        ' Behavior depends on the upper-cased tab caption, so renaming a tab changes which control
        ' gets focus. The "PATIENT" tab deliberately does nothing.
        tabName = tabMain.SelectedTab.Text.ToUpper
        'sets the focus on tag with the desired tabName
        Select Case tabName
            Case "PATIENT"

            Case "FAX"
                tvDestCodes.Select()

            Case "NOTIFY"
                tvNotifyList.Select()
        End Select
    End Sub


    Private Sub txtNotifyMsg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyCode = System.Windows.Forms.Keys.A Then
            If CBool(e.Modifiers = System.Windows.Forms.Keys.Control) Then
                txtNotifyMsg.SelectAll()
            End If
        End If
    End Sub


    Private Sub lblUser_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
        Handles lblUser.LinkClicked

        ' Resets the main form's ActivityLapse counter, then copies user and system information to
        ' the clipboard only when the label shows text.
        mainForm.ActivityLapse = 0
        If lblUser.Text.Length > 0 Then Clipboard.SetDataObject(GetUserSystemInfo())

    End Sub

    Private Sub dtpDOB_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strMsg As String = ""

        ' A date later than the current moment is rejected when focus leaves the field: the picker
        ' is cleared and focus goes back to it. Text that is not a date is left alone.
        If IsDate(dtpDOB.GetText()) Then
            If CDate(dtpDOB.GetText()) > Now() Then
                strMsg = "The DOB field cannot contain future dates."
                MessageBox.Show(strMsg, "GaltaTec - Invalid Date Value")
                dtpDOB.Value = Nothing
                dtpDOB.Focus()
                Exit Sub
            End If
        End If
    End Sub

    '************************************************************************
    '*  This method puts up the frmEditDocList dialog and passes it a 
    '*  collection of the documents to display.  When the user clicks
    '*  ok, the array is passed back into this form, and all existing
    '*  documents are replaced.  Documents that have been removed from
    '*  the list are deleted from the disk.
    '***********************************************************************
    Private Sub tsbtnEditDocList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles tsbtnEditDocList.Click

        Dim i As Integer = 0
        Dim objDocList As New frmEditDocList
        Dim objDoc As CaptureDoc

        objDocList.Initialize(mobjSkateItem.DocumentList, mobjSkateItem.TrackNo)
        objDocList.ShowDialog(Me)
        ' Cancelling leaves DocumentList unchanged and deletes no files.
        If objDocList.Cancelled = True Then Exit Sub

        'delete any documents that have been removed from the list
        If objDocList.DeletionList.Count > 0 Then
            For i = 0 To objDocList.DeletionList.Count - 1
                objDoc = objDocList.DeletionList.Item(i)
                Try
                    ' Each failed delete, such as a missing or locked file, is ignored, so the
                    ' remaining files are still processed and the list is still replaced.
                    File.Delete(objDoc.ImageFilePath)
                Catch ex As Exception
                End Try
            Next
        End If

        'reload the document list. an index of zero reloads the first document in the list
        mobjSkateItem.DocumentList = objDocList.DocumentList
        DisplayDocList(0)
    End Sub

    Private Sub tsbtnDeleteDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strMsg As String
        Dim intDocIndex As Integer

        strMsg = "You are about to delete the document currently being viewed. Do you wish to delete this document from the Append list?"
        ' The document removed is the one at the combo's current position.
        intDocIndex = tscboDocList.SelectedIndex

        If MessageBox.Show(strMsg, "GaltaTec", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            mobjSkateItem.DocumentList.Remove(intDocIndex)
            ' If the removed document was the last one, the index now equals Count, so it steps
            ' back by one. Example: with 3 documents, deleting index 2 leaves Count 2 and shows
            ' index 1. Deleting the only document gives index -1.
            If intDocIndex = mobjSkateItem.DocumentList.Count Then
                intDocIndex = intDocIndex - 1
            End If
            DisplayDocList(intDocIndex)
        End If
    End Sub

    Private Function GetPatientFromDataEntryPanel() As Patient
        ' Builds the result according to the mode SetPatientDisplay or cmdSearch_Click last set.
        ' Any mode not listed returns Nothing, which cmdSearch_Click checks for.
        Select Case mPatientDataEntryType
            Case PatientDataEntryMode.EditPatient
                SetPatientDataFromDataEntryPanel(currPatient, False)
                Return currPatient
            Case PatientDataEntryMode.NewPatient
                Dim pat As New Patient
                ' BuildPatientsCustomFields is called before the panel is copied, because the copy
                ' loop reads pPatient.CustomFields by the same index as mobjCustomFields.
                Call BuildPatientsCustomFields(pat)
                SetPatientDataFromDataEntryPanel(pat, False)
                Return pat
            Case PatientDataEntryMode.SearchPatient
                Dim pat As New Patient
                ' Search criteria carry only identity fields; the custom fields are never built
                ' for them.
                SetPatientDataFromDataEntryPanel(pat, True)
                Return pat
            Case PatientDataEntryMode.SearchResultPatient
                Call BuildPatientsCustomFields(currPatient)
                SetPatientDataFromDataEntryPanel(currPatient, False)
                Return currPatient

            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Copies the panel into an existing Patient. Each date is assigned only when ValidDate accepts
    ''' it; otherwise the patient keeps its earlier value, which matters in EditPatient mode.
    ''' </summary>
    Private Sub SetPatientDataFromDataEntryPanel(ByRef pPatient As Patient, ByVal isForSearch As Boolean)
        Dim cField As cCustomField
        Dim ctrl As Control
        Dim i As Integer = 0

        pPatient.LastName = txtPatLastName.Text
        pPatient.FirstName = txtPatFirstName.Text
        pPatient.AccountNumber = txtPatAcctNo.Text
        pPatient.MRN = txtPatMRN.Text
        If ValidDate(dtpDOB.Value) Then
            pPatient.DOB = dtpDOB.Value
        End If
        pPatient.InsuranceID = txtPatInsID.Text
        pPatient.Payer = cboPatPayer.Text()
        If ValidDate(dtpAdmitDate.Value) Then
            pPatient.AdmitDate = dtpAdmitDate.Value
        End If

        'If meno fields are not required then exit
        If isForSearch Then
            Exit Sub
        End If

        ' The typed page range goes through ResolvePageRangeValues before it is stored, rather
        ' than being kept as raw text.
        pPatient.PageRange = ResolvePageRangeValues(txtPatPageRange.Text)
        pPatient.Comments = txtComments.Text
        ' The export flag is forced to False whenever the current user lacks AllowExport, whatever
        ' the checkbox shows.
        If gobjCurrentUser.AllowExport = True Then
            pPatient.IsToBeExported = chkExportPatient.Checked
        Else
            pPatient.IsToBeExported = False
        End If

        ' Control i in mobjCustomFields is paired with field i of the patient. The loop is bounded
        ' by mobjCustomFields.Count, so the patient must have at least that many custom fields.
        For i = 0 To mobjCustomFields.Count - 1
            cField = pPatient.CustomFields.Item(i)
            ctrl = mobjCustomFields.Item(i).FieldControl
            If TypeOf ctrl Is TextBox Then
                Dim txt As TextBox = ctrl
                cField.ActualValue = txt.Text
            ElseIf TypeOf ctrl Is DateTimePicker Then
                Dim datepick As DateTimePicker = ctrl
                If ValidDate(datepick.Value) Then
                    ' The date is stored as text through ToString and read back by
                    ' SetPatientDisplay with IsDate and CDate, so both sides use the same current
                    ' culture.
                    cField.ActualValue = datepick.Value().ToString()
                Else
                    cField.ActualValue = ""
                End If

            ElseIf TypeOf ctrl Is CheckBox Then
                Dim chkbox As CheckBox = ctrl
                ' Checkbox state is stored as the text "True" or "False", which SetPatientDisplay
                ' converts back with StringToBool.
                cField.ActualValue = chkbox.Checked.ToString
            ElseIf TypeOf ctrl Is ComboBox Then
                Dim combo As ComboBox = ctrl
                If combo.SelectedItem.ToString <> "<none>" Then
                    cField.ActualValue = combo.SelectedItem.ToString
                End If
            End If
        Next
    End Sub

    Private Sub SetPatientViewMode(ByVal viewType As PatientViewMode)
        ' The mode is stored before the panels are switched, so later checks of patientViewType
        ' see the new value.
        patientViewType = viewType

        Select Case patientViewType
            Case PatientViewMode.PatientDataEntry
                pnlPatientList.Visible = False
                pnlPatient.Visible = True
                pnlPatient.Dock = DockStyle.Fill
                pnlPatient.BringToFront()
                tsbtnAddPatient.Enabled = False
            Case PatientViewMode.PatientList
                pnlPatient.Visible = False
                pnlPatientList.Visible = True
                pnlPatientList.Dock = DockStyle.Fill
                pnlPatientList.BringToFront()

        End Select
        ' Button states are set outside the Select. Add is enabled only in list view, while View
        ' and the three save buttons are enabled only in data-entry view.
        If (patientViewType = PatientViewMode.PatientList) Then
            tsbtnAddPatient.Enabled = True
        Else
            tsbtnAddPatient.Enabled = False
        End If
        If (patientViewType = PatientViewMode.PatientDataEntry) Then
            tsbtnViewPatients.Enabled = True
            tsbtnSavePatient.Enabled = True
            tsbtnSaveAddPatient.Enabled = True
            tsbtnSaveReusePatient.Enabled = True


        Else
            tsbtnViewPatients.Enabled = False
            tsbtnSavePatient.Enabled = False
            tsbtnSaveAddPatient.Enabled = False
            tsbtnSaveReusePatient.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Loads a patient into the data-entry panel. It records the mode and currPatient first, even
    ''' when pPatient is Nothing, because later reads and saves depend on both.
    ''' </summary>
    Private Sub SetPatientDisplay(ByRef pPatient As Patient, ByVal pPatientDataEntryType As PatientDataEntryMode)
        Dim i As Integer = 0
        Dim intJ As Integer = 0
        Dim selIndex As Integer = -1
        Dim strPayer As String = ""
        Dim cField As cCustomField
        Dim ctrl As Control
        Dim strVal As String = ""

        mPatientDataEntryType = pPatientDataEntryType
        currPatient = pPatient

        Try
            'set the visibility of the command buttons based on the data entry mode.
            Select Case mPatientDataEntryType
                Case PatientDataEntryMode.EditPatient
                    cmdSearch.Visible = False
                    cmdChange.Visible = False
                Case PatientDataEntryMode.NewPatient
                    cmdSearch.Visible = True
                    cmdChange.Visible = False
                Case PatientDataEntryMode.SearchPatient
                    cmdSearch.Visible = True
                    cmdChange.Visible = False
                Case PatientDataEntryMode.SearchResultPatient
                    cmdSearch.Visible = False
                    cmdChange.Visible = True
            End Select

            'reset data entry panel values
            ResetPatientDisplay()

            pnlPatient.ScrollControlIntoView(txtPatFirstName)

            'if there is no data in the object return
            If pPatient Is Nothing Then Exit Sub

            txtPatLastName.Text = pPatient.LastName
            ' A nonzero PatientInfoSource locks the identity fields (read-only text boxes,
            ' disabled pickers and payer combo); zero leaves them editable.
            txtPatLastName.ReadOnly = CBool(pPatient.PatientInfoSource)
            txtPatFirstName.Text = pPatient.FirstName
            txtPatFirstName.ReadOnly = CBool(pPatient.PatientInfoSource)
            txtPatAcctNo.Text = pPatient.AccountNumber
            txtPatAcctNo.ReadOnly = CBool(pPatient.PatientInfoSource)
            ' MaxDate keeps the date-of-birth picker from selecting a future date.
            dtpDOB.MaxDate = Now()
            dtpDOB.Enabled = Not CBool(pPatient.PatientInfoSource)


            ' An invalid stored date leaves the picker at the cleared value set by
            ' ResetPatientDisplay.
            If ValidDate(pPatient.DOB) Then
                dtpDOB.Value = pPatient.DOB
            End If

            If ValidDate(pPatient.AdmitDate) Then
                dtpAdmitDate.Value = pPatient.AdmitDate
            End If

            dtpAdmitDate.Enabled = Not CBool(pPatient.PatientInfoSource)
            txtPatMRN.Text = pPatient.MRN
            txtPatMRN.ReadOnly = CBool(pPatient.PatientInfoSource)
            txtPatInsID.Text = pPatient.InsuranceID
            txtPatInsID.ReadOnly = CBool(pPatient.PatientInfoSource)
            'Need to match payer name to combo box item
            selIndex = -1
            ' The payer must match an item exactly; when nothing matches, selIndex stays -1 and no
            ' payer is selected.
            For i = 0 To cboPatPayer.Items.Count() - 1
                If cboPatPayer.Items(i) = pPatient.Payer Then
                    selIndex = i
                    Exit For
                End If
            Next
            cboPatPayer.SelectedIndex = selIndex
            cboPatPayer.Enabled = Not CBool(pPatient.PatientInfoSource)
            txtComments.Text = pPatient.Comments
            chkExportPatient.Checked = pPatient.IsToBeExported
            txtPatPageRange.Text = pPatient.PageRange

            For i = 0 To mobjCustomFields.Count - 1
                cField = pPatient.CustomFields.Item(i)
                ctrl = mobjCustomFields.Item(i).FieldControl
                If TypeOf ctrl Is TextBox Then
                    Dim txt As TextBox = ctrl
                    ' In EditPatient mode the stored value always replaces the text, even when it
                    ' is empty. In other modes an empty stored value keeps the default placed by
                    ' ResetPatientDisplay.
                    If mPatientDataEntryType = PatientDataEntryMode.EditPatient Then
                        txt.Text = cField.ActualValue()
                    Else
                        If Not String.IsNullOrEmpty(cField.ActualValue) Then
                            txt.Text = cField.ActualValue
                        End If

                    End If

                ElseIf TypeOf ctrl Is DateTimePicker Then
                    Dim datepick As DateTimePicker = ctrl
                    ' Date text that IsDate rejects clears the picker.
                    If IsDate(cField.ActualValue) Then
                        datepick.Value = CDate(cField.ActualValue)
                    Else
                        datepick.Value = Nothing
                    End If
                ElseIf TypeOf ctrl Is CheckBox Then
                    Dim chkbox As CheckBox = ctrl
                    chkbox.Checked = SkateLib.Utilities.StringToBool(cField.ActualValue)
                ElseIf TypeOf ctrl Is ComboBox Then
                    Dim combo As ComboBox = ctrl
                    ' Combo matching ignores case. When no item matches, the first item (index 0)
                    ' is selected.
                    selIndex = 0
                    For intJ = 0 To combo.Items.Count - 1
                        If combo.Items(intJ).ToString().ToUpper = cField.ActualValue.ToUpper Then
                            selIndex = intJ
                            Exit For
                        End If

                    Next
                    combo.SelectedIndex = selIndex
                End If
            Next

            txtPatLastName.Focus()
        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Clears every standard field, re-enables any fields a sourced patient had locked, and sets
    ''' each custom field to its default. Text boxes get DefaultValue, dates are cleared and
    ''' checkboxes are unchecked.
    ''' </summary>
    Private Sub ResetPatientDisplay()
        Dim i As Integer = 0
        Dim intJ As Integer = 0
        Dim cField As cCustomField
        Dim ctrl As Control

        txtPatLastName.Text = ""
        txtPatLastName.ReadOnly = False
        txtPatFirstName.Text = ""
        txtPatFirstName.ReadOnly = False
        txtPatAcctNo.Text = ""
        txtPatAcctNo.ReadOnly = False
        txtPatMRN.Text = ""
        txtPatMRN.ReadOnly = False
        dtpDOB.Value = Nothing
        dtpDOB.Enabled = True
        dtpAdmitDate.Value = Nothing
        dtpAdmitDate.Enabled = True
        txtPatInsID.Text = ""
        txtPatInsID.ReadOnly = False
        cboPatPayer.SelectedIndex = -1
        cboPatPayer.Text = ""
        cboPatPayer.Enabled = True
        txtComments.Text = ""
        chkExportPatient.Checked = False
        txtPatPageRange.Text = ""

        For i = 0 To mobjCustomFields.Count - 1
            cField = mobjCustomFields.Item(i)
            ctrl = cField.FieldControl
            If TypeOf ctrl Is TextBox Then
                Dim txt As TextBox = ctrl
                txt.Text = cField.DefaultValue
            ElseIf TypeOf ctrl Is DateTimePicker Then
                Dim datepick As DateTimePicker = ctrl
                datepick.Value = Nothing
            ElseIf TypeOf ctrl Is CheckBox Then
                Dim chkbox As CheckBox = ctrl
                chkbox.Checked = False
            ElseIf TypeOf ctrl Is ComboBox Then
                Dim ccbo As ComboBox = ctrl
                ' A combo starts at its first item and moves to the item that matches DefaultValue
                ' ignoring case, when one exists.
                ccbo.SelectedIndex = 0
                If Not String.IsNullOrEmpty(cField.DefaultValue) Then
                    For intJ = 0 To ccbo.Items.Count - 1
                        If ccbo.Items(intJ).ToString().ToUpper = cField.DefaultValue.ToUpper Then
                            ccbo.SelectedIndex = intJ
                            Exit For
                        End If

                    Next
                End If
            End If

        Next
    End Sub

    Private Sub tsbtnAddPatient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnAddPatient.Click
        Dim pat As Patient = Nothing

        'change the view so the data entry panel is visible
        SetPatientViewMode(PatientViewMode.PatientDataEntry)

        'obtain new patient object and resert the data entry panel
        SetPatientDisplay(pat, PatientDataEntryMode.NewPatient)
    End Sub

    Private Sub tsbtnSavePatient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnSavePatient.Click
        ' Saves the patient and returns to the patient list.
        Call SavePatient(False, False)
    End Sub

    Private Sub tsbtnSaveAddPatient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnSaveAddPatient.Click
        ' Saves the patient and opens a blank form for the next one.
        Call SavePatient(True, False)
    End Sub
    Private Sub tsbtnSaveReusePatient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnSaveReusePatient.Click
        ' Saves the patient and starts the next one from a copy of its values.
        Call SavePatient(True, True)
    End Sub
    Private Sub SavePatient(ByVal isAddingAnotherPatient As Boolean, ByVal isReusingPatient As Boolean)
        Dim strMsg As String = ""

        ' The mode stored by SetPatientDisplay decides whether this edits currPatient or builds a
        ' new Patient.
        Dim pat As Patient = GetPatientFromDataEntryPanel()


        'need to verify that the required fields are populated
        If VerifyRequiredFields(pat) = False Then
            strMsg = "Patient fields marked with an asterik (*) are required."
            MessageBox.Show(strMsg, "GaltaTec", MessageBoxButtons.OK)
            Exit Sub
        End If

        If CDate(dtpDOB.Value) > Now() Then
            MessageBox.Show("Future dates are not allowed for date of birth.", "GaltaTec")
            Exit Sub
        End If
        ' In EditPatient mode the patient object already belongs to a list frame and has been
        ' changed in place, so only new and search-result patients are added to PatientList and to
        ' the list view.
        If mPatientDataEntryType <> PatientDataEntryMode.EditPatient Then
            'save the patient object to the collection
            mobjSkateItem.PatientList.Add(pat)
            patientListView.AddPatient(pat)
        End If

        If isAddingAnotherPatient Then
            If isReusingPatient Then
                ' A clone is shown so the next entry does not change the patient just saved.
                ' SearchResultPatient mode makes the next save build custom fields on the clone
                ' and add it as a separate patient.
                Dim pt As Patient = pat.Clone
                SetPatientDisplay(pt, PatientDataEntryMode.SearchResultPatient)
            Else
                Dim pt As Patient = Nothing
                SetPatientDisplay(pt, PatientDataEntryMode.NewPatient)
            End If
        Else
            'redraw the list of patients with the one added
            SetPatientViewMode(PatientViewMode.PatientList)
            patientListView.Refresh()
        End If
        ' The caption shows the current frame count, for example "View Patients (3)" after a third
        ' patient is saved.
        tsbtnViewPatients.Text = String.Format("View Patients ({0})", patientListView.PatientFrames.Count().ToString())

    End Sub

    Private Sub tsbtnViewPatients_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnViewPatients.Click
        SetPatientViewMode(PatientViewMode.PatientList)
    End Sub


    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdSearch.Click

        Dim patSearch As Patient
        Dim patSearchResult As Patient

        ' The mode is switched to SearchPatient before reading the panel, so
        ' GetPatientFromDataEntryPanel returns a criteria-only Patient.
        mPatientDataEntryType = PatientDataEntryMode.SearchPatient
        'get values from data entry panel
        patSearch = GetPatientFromDataEntryPanel()
        If patSearch Is Nothing Then Exit Sub

        'verify that search criteria has been entered
        If VerifyCriteria(patSearch) = False Then
            Exit Sub
        End If

        'return the search result
        patSearchResult = Me.Search(patSearch)
        If patSearchResult IsNot Nothing Then
            ' Custom fields are built on the result before it is displayed, because
            ' SetPatientDisplay indexes pPatient.CustomFields.
            BuildPatientsCustomFields(patSearchResult)
            SetPatientDisplay(patSearchResult, PatientDataEntryMode.SearchResultPatient)
        Else
            ' With no match, the mode goes back to NewPatient and the entered values stay on
            ' screen, so a later save stores them as a new patient.
            mPatientDataEntryType = PatientDataEntryMode.NewPatient
        End If

    End Sub

    Private Sub patientListView_PatientFrameCommandSelected(ByVal FrameIndex As Integer, ByVal FrameCommand As LandaRen.GaltaTec.PatientFrameControl.PatientFrameListView.PatientFrameCommandType) Handles patientListView.PatientFrameCommandSelected
        ' ChangeLeft and ChangeRight both open the same edit path; only Delete differs.
        Select Case FrameCommand
            Case LandaRen.GaltaTec.PatientFrameControl.PatientFrameListView.PatientFrameCommandType.Delete
                Call DeletePatient(FrameIndex)
            Case LandaRen.GaltaTec.PatientFrameControl.PatientFrameListView.PatientFrameCommandType.ChangeLeft
                Call EditPatient(FrameIndex)
            Case LandaRen.GaltaTec.PatientFrameControl.PatientFrameListView.PatientFrameCommandType.ChangeRight
                Call EditPatient(FrameIndex)
        End Select
    End Sub

    Private Sub EditPatient(ByVal Index As Integer)
        ' The frame's Patient becomes currPatient in EditPatient mode. A later save writes the
        ' panel into that same object through GetPatientFromDataEntryPanel, which is why
        ' SavePatient does not add it again.
        Dim frame As PatientFrameControl.PatientFrame = patientListView.PatientFrames(Index)
        Dim pat As Patient
        pat = frame.Patient

        SetPatientViewMode(PatientViewMode.PatientDataEntry)
        SetPatientDisplay(pat, PatientDataEntryMode.EditPatient)
        frame.Patient = pat

    End Sub

    Private Sub DeletePatient(ByVal Index As Integer)
        Dim myMsg As String
        myMsg = "Remove patient from list?"
        If MessageBox.Show(myMsg, "GaltaTec Patient Indexing", MessageBoxButtons.YesNo) = DialogResult.Yes Then
            ' Only the list view's frame is removed here; AddPatientListToUploadPackage later
            ' rebuilds PatientList from the remaining frames.
            patientListView.RemovePatient(Index)
            tsbtnViewPatients.Text = String.Format("View Patients ({0})", patientListView.PatientFrames.Count().ToString())
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds PatientList from the frames in display order. Clearing it first keeps repeated
    ''' calls from adding duplicates; with no frames the list is simply left empty.
    ''' </summary>
    Private Sub AddPatientListToUploadPackage()
        mobjSkateItem.ClearPatientList()
        If patientListView.PatientFrames.Count = 0 Then Exit Sub
        For Each frm As PatientFrameControl.PatientFrame In patientListView.PatientFrames
            mobjSkateItem.PatientList.Add(frm.Patient)
        Next
    End Sub

    Private Sub cmdChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdChange.Click

        Dim pat As Patient = Nothing

        ' Drops the displayed search result and returns to a blank NewPatient form.
        SetPatientDisplay(pat, PatientDataEntryMode.NewPatient)

    End Sub

    Private Sub tsbtnTrackNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnTrackNo.Click
        ' Resets the activity counter and copies the item's tracking number to the clipboard as
        ' text.
        mainForm.ActivityLapse = 0
        Clipboard.SetDataObject(mobjSkateItem.TrackNo.ToString)
    End Sub

    Private Sub frmDialog_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Me.SizeChanged

        ' Keeps the tab control's height tied to the form's height and stretches the divider line
        ' to Panel1's height.
        tabMain.Height = Me.Height - 106
        dividerLine.Y2 = Panel1.Height
    End Sub

    Private Sub tslblDocLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles tslblDocLabel.Click
        ' Copies the current label into the textbox while it is still hidden, so
        ' ResolveDocLabelEdit then switches into editing mode.
        tstxtDocLabel.Text = CurrentDoc.DocumentLabel
        ResolveDocLabelEdit()
    End Sub

    Private Sub tstxtDocLabel_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles tstxtDocLabel.KeyDown
        If e.KeyCode = Keys.Enter Then
            ResolveDocLabelEdit()
            ' Marking the key handled stops any further processing of Enter after editing ends.
            e.Handled = True
        End If
    End Sub

    Private Sub tstxtDocLabel_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tstxtDocLabel.Leave
        ResolveDocLabelEdit()
    End Sub

    Private Sub tstxtDocLabel_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles tstxtDocLabel.TextChanged

        ' Each text change is written straight into CurrentDoc, so an edit takes effect
        ' immediately; Enter and Leave only switch the view back.
        CurrentDoc.DocumentLabel = tstxtDocLabel.Text
    End Sub
    Private mflgResolvingDocLabel As Boolean = False
    Private Sub ResolveDocLabelEdit()
        Dim blnIsVisible As Boolean

        ' Guards against re-entry. Hiding tstxtDocLabel while it has focus raises its Leave event,
        ' which calls this method again. Because mflgResolvingDocLabel stays True until the end, that nested call
        ' returns at once instead of toggling the view back.
        If mflgResolvingDocLabel Then Exit Sub
        mflgResolvingDocLabel = True

        ' The textbox's visibility tells which way to switch. When it is visible, editing ends and
        ' the document list is redisplayed at the current index so the new label shows.
        blnIsVisible = tstxtDocLabel.Visible

        If blnIsVisible Then
            tstxtDocLabel.Visible = False
            tscboDocList.Visible = True
            tslblOf.Visible = True
            tslblDocCount.Visible = True
            DisplayDocList(tscboDocList.SelectedIndex)
        Else
            tstxtDocLabel.Visible = True
            tscboDocList.Visible = False
            tslblOf.Visible = False
            tslblDocCount.Visible = False
            ' Focus and select-all let typing replace the whole label at once.
            tstxtDocLabel.Focus()
            tstxtDocLabel.SelectAll()
        End If

        mflgResolvingDocLabel = False
    End Sub

    Private Sub txtMessage_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMessage.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            ' Enter is blocked once the message reaches 14 lines as counted by GetLineCount, which
            ' limits the number of lines in the message.
            If GetLineCount(txtMessage.Text) >= 14 Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub tsbZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbZoomIn.Click
        ' Zooms the document viewer one step in.
        pdfViewer.ZoomIn()
    End Sub

    Private Sub tsbZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbZoomOut.Click
        ' Zooms the document viewer one step out.
        pdfViewer.ZoomOut()

    End Sub


End Class
