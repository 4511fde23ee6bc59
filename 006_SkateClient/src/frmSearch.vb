' Runs a patient lookup dialog. Search builds a Patient from the typed criteria, sends it to the
' web service as XML and loads the returned Patients into lvResults. Picking a row makes that
' patient the selection. The SearchStatus property works as a small state machine: it swaps the
' search and results panels and relabels cmdSearch, and cmdSearch_Click branches on that label to
' either search or confirm. OK and Cancel hide the form rather than closing it, so the caller
' reads Canceled and SelectedPatient afterwards, and Initialize resets the screen to an empty
' search.
Imports SkateLib

Public Class frmSearch

    '----------------------------------------------------------------------------------------------------
    Private Enum PatientSearchStatus
        NewSearch       '-- Showing Search Screen (with no search criteria)
        Searching       '-- In process of searching for patients
        Searched        '-- Search is complete - Results are being displayed
        Selected        '-- A Patient Results has been selected
    End Enum

    '----------------------------------------------------------------------------------------------------
    Private mflgCanceled As Boolean = False
    ''' <summary>
    ''' Rows in lvResults are added in this collection's order, so list index i always refers to
    ''' mobjResults.Item(i).
    ''' </summary>
    Private mobjResults As Patients
    Private mobjSearch As Patient
    Private mobjSelectedPatient As Patient
    Private mSearchStatus As PatientSearchStatus

    '----------------------------------------------------------------------------------------------------
    Public ReadOnly Property Canceled() As Boolean
        Get
            Return mflgCanceled
        End Get
    End Property

    '----------------------------------------------------------------------------------------------------
    Public Property Results() As Patients
        Get
            Return mobjResults
        End Get
        Set(ByVal Value As Patients)
            Dim intCTR As Integer
            Dim objPatient As Patient
            Dim objItem As ListViewItem


            '--------------------------------------------------------------------------
            mobjResults = Value
            ' The list is cleared before the Nothing and Count checks, so assigning Nothing or an
            ' empty collection leaves an empty list.
            lvResults.Items.Clear()
            If Not mobjResults Is Nothing Then
                If mobjResults.Count > 0 Then

                    ' The loop adds one row per patient in collection order;
                    ' lvResults_SelectedIndexChanged depends on that order to map a clicked row
                    ' back to its Patient.
                    For intCTR = 0 To mobjResults.Count - 1
                        objPatient = mobjResults.Item(intCTR)
                        If objPatient.PatientInfoSource = Patient.skPatientInfoSource.GaltaTecDB Then
                            ' Image 0 of ilImages marks patients whose info came from the
                            ' GaltaTecDB source. Rows from other sources get no image.
                            objItem = lvResults.Items.Add(objPatient.LastName & ", " & objPatient.FirstName, 0)
                        Else
                            objItem = lvResults.Items.Add(objPatient.LastName & ", " & objPatient.FirstName)
                        End If
                        ' An invalid date still adds an empty subitem, so the later columns stay
                        ' aligned: name, DOB, account number, admit date, MRN.
                        If Utilities.ValidDate(objPatient.DOB) Then
                            objItem.SubItems.Add(objPatient.DOB.ToShortDateString)
                        Else
                            objItem.SubItems.Add("")
                        End If
                        objItem.SubItems.Add(objPatient.AccountNumber)
                        If Utilities.ValidDate(objPatient.AdmitDate) Then
                            objItem.SubItems.Add(objPatient.AdmitDate.ToShortDateString)
                        Else
                            objItem.SubItems.Add("")
                        End If
                        objItem.SubItems.Add(objPatient.MRN)
                    Next
                End If
            End If

            '--------------------------------------------------------------------------
        End Set
    End Property

    '----------------------------------------------------------------------------------------------------
    Public Property SelectedPatient() As Patient
        Get
            Return mobjSelectedPatient
        End Get
        Set(ByVal Value As Patient)

            '--------------------------------------------------------------------------
            mobjSelectedPatient = Value
            ' Assigning Nothing leaves the status unchanged, so cmdSearch can still read OK with
            ' no patient selected; the Nothing check in cmdSearch_Click covers that case.
            If Not mobjSelectedPatient Is Nothing Then
                SearchStatus = PatientSearchStatus.Selected
            End If

            '--------------------------------------------------------------------------
        End Set
    End Property

    '----------------------------------------------------------------------------------------------------
    Private Property SearchStatus() As PatientSearchStatus
        Get
            Return mSearchStatus
        End Get
        Set(ByVal Value As PatientSearchStatus)
            '--------------------------------------------------------------------------
            mSearchStatus = Value
            Select Case mSearchStatus
                ' NewSearch empties every criteria text box, including the DOB text, but leaves
                ' dtpPatDOB's value as it was.
                Case PatientSearchStatus.NewSearch
                    grpResults.Visible = False
                    grpSearch.Visible = True
                    txtPatLastName.Text = ""
                    txtPatFirstName.Text = ""
                    txtPatAcctNo.Text = ""
                    txtPatMRN.Text = ""
                    txtPatDOB.Text = ""
                    txtPatInsID.Text = ""
                    txtPatPayer.Text = ""
                    cmdSearch.Text = "Search"
                    cmdSearch.Enabled = True
                    cmdNewSearch.Enabled = True
                    cmdCancel.Enabled = True
                ' All three buttons are disabled while the search call runs, so the user cannot
                ' start a second search or close the form; the panels stay as they were.
                Case PatientSearchStatus.Searching
                    cmdSearch.Text = "Search"
                    cmdSearch.Enabled = False
                    cmdCancel.Enabled = False
                    cmdNewSearch.Enabled = False
                ' Searched swaps the panels and keeps cmdSearch disabled until a row is picked,
                ' which moves the form to Selected.
                Case PatientSearchStatus.Searched
                    grpResults.Visible = True
                    grpSearch.Visible = False
                    cmdSearch.Text = "Search"
                    cmdSearch.Enabled = False
                    cmdCancel.Enabled = True
                    cmdNewSearch.Enabled = True
                Case PatientSearchStatus.Selected
                    ' Relabelling the button to OK is what makes cmdSearch_Click confirm the
                    ' selection instead of searching.
                    cmdSearch.Text = "OK"
                    cmdSearch.Enabled = True
                    cmdCancel.Enabled = True
                    cmdNewSearch.Enabled = True
            End Select

            '--------------------------------------------------------------------------
        End Set
    End Property

    '----------------------------------------------------------------------------------------------------
    Public Sub Initialize()

        '------------------------------------------------------------------------------
        SearchStatus = PatientSearchStatus.NewSearch

        '------------------------------------------------------------------------------
    End Sub

    '----------------------------------------------------------------------------------------------------
    Private Sub Search()
        Dim pSearch As New Patient
        Dim pResults As Patients
        Dim intCTR As Integer

        '------------------------------------------------------------------------------
        If VerifyCriteria(pSearch) Then
            SearchStatus = PatientSearchStatus.Searching
            ' The web call runs synchronously on the UI thread, so the wait cursor is the only
            ' sign of progress until it returns.
            Me.Cursor = Cursors.WaitCursor
            pResults = GetSearchResults(pSearch)
            Me.Cursor = Cursors.Default
            ' On failure the status stays Searching, so the buttons are re-enabled by hand.
            ' cmdSearch still reads Search, so clicking it retries with the same criteria.
            If pResults Is Nothing Then
                MessageBox.Show("The patient search could not be completed. Please try again.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                cmdSearch.Enabled = True
                cmdCancel.Enabled = True
                cmdNewSearch.Enabled = True
                Exit Sub
            End If
            ' Results is filled before the status changes to Searched, so the list is complete
            ' when the results panel becomes visible.
            Results = pResults
            SearchStatus = PatientSearchStatus.Searched
        End If

        '------------------------------------------------------------------------------
    End Sub

    '----------------------------------------------------------------------------------------------------
    Private Function GetSearchResults(ByRef pSearch As Patient) As Patients
        Dim strResults As String = ""
        Dim flgResultsReturned As Boolean = False
        Dim objWebService As SkateClient.SkateServices.SkateServices
        Dim objHeader As SkateClient.SkateServices.SKInfoHeader
        Dim flgLoggingError As Boolean = False
        Dim objLogValues As LoggerFieldValues

        '------------------------------------------------------------------------------
        Try
            '-- Lookup webservice...
            objWebService = ResolveWebService(gobjCurrentUser.RHAID)
            ' The criteria Patient is serialized to XML and passed through Encrypt before
            ' SearchPatients is called. The reply goes through Decrypt, and that XML is what
            ' LoadXML parses into the returned collection.
            strResults = Decrypt(objWebService.SearchPatients(Encrypt(pSearch.GetXMLOutput)))
            '-- Return results...
            GetSearchResults = New Patients
            GetSearchResults.LoadXML(strResults)
        Catch oException As Exception
            ' Any failure returns Nothing, so the caller can report that the search failed rather
            ' than showing no matches.
            GetSearchResults = Nothing
            ' The exception is written to the log only when gflgLoggingOn is set; otherwise it is
            ' swallowed and only the Nothing result reports the failure.
            If gflgLoggingOn Then gobjLog.WriteEntry(oException, objLogValues)
        End Try

        '------------------------------------------------------------------------------
    End Function

    '----------------------------------------------------------------------------------------------------
    Private Function VerifyCriteria(ByRef pSearch As Patient) As Boolean
        Dim flgRetVal As Boolean = False

        '------------------------------------------------------------------------------
        pSearch.LastName = txtPatLastName.Text
        ' Each Or folds in one field, so the result is True if any of last name, first name,
        ' account number, MRN or insurance ID has text.
        flgRetVal = flgRetVal Or (pSearch.LastName.Length > 0)
        pSearch.FirstName = txtPatFirstName.Text
        flgRetVal = flgRetVal Or (pSearch.FirstName.Length > 0)
        pSearch.AccountNumber = txtPatAcctNo.Text
        flgRetVal = flgRetVal Or (pSearch.AccountNumber.Length > 0)
        pSearch.MRN = txtPatMRN.Text
        flgRetVal = flgRetVal Or (pSearch.MRN.Length > 0)
        ' DOB is copied only when the text parses as a date, and it never sets flgRetVal. If only
        ' a DOB is entered, the function returns False and no search runs.
        If IsDate(txtPatDOB.Text) Then
            pSearch.DOB = CDate(txtPatDOB.Text)
        End If
        pSearch.InsuranceID = txtPatInsID.Text
        flgRetVal = flgRetVal Or (pSearch.InsuranceID.Length > 0)
        ' Payer is copied into the criteria but does not count toward the result, so a payer alone
        ' is not enough to search.
        pSearch.Payer = txtPatPayer.Text
        Return flgRetVal

        '------------------------------------------------------------------------------
    End Function

    '----------------------------------------------------------------------------------------------------
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click

        '------------------------------------------------------------------------------
        Select Case cmdSearch.Text.ToUpper
            Case "OK"
                If mobjSelectedPatient Is Nothing Then Exit Sub
                mflgCanceled = False
                ' Hide keeps the form object alive, so the caller can still read SelectedPatient
                ' and Canceled.
                Me.Hide()
            Case "SEARCH"
                Me.Search()
        End Select

        '------------------------------------------------------------------------------
    End Sub

    '----------------------------------------------------------------------------------------------------
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        '------------------------------------------------------------------------------
        mflgCanceled = True
        Me.Hide()

        '------------------------------------------------------------------------------
    End Sub

    '----------------------------------------------------------------------------------------------------
    Private Sub cmdNewSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewSearch.Click

        '------------------------------------------------------------------------------
        SearchStatus = PatientSearchStatus.NewSearch

        '------------------------------------------------------------------------------
    End Sub

    '----------------------------------------------------------------------------------------------------
    Private Sub dtpPatDOB_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpPatDOB.ValueChanged

        '------------------------------------------------------------------------------
        txtPatDOB.Text = dtpPatDOB.Value.ToShortDateString

        '------------------------------------------------------------------------------
    End Sub

    '----------------------------------------------------------------------------------------------------
    Private Sub lvResults_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvResults.SelectedIndexChanged
        Dim objItem As Patient

        '------------------------------------------------------------------------------
        Try
            ' SelectedIndices(0) throws when no row is selected, and the access also fails when
            ' mobjResults is Nothing. Both cases fall to the Catch and assign Nothing, which
            ' leaves the current status unchanged.
            objItem = mobjResults.Item(lvResults.SelectedIndices(0))
        Catch oEx As Exception
            objItem = Nothing
        End Try
        SelectedPatient = objItem

        '------------------------------------------------------------------------------
    End Sub
End Class
