' Photo-capture form that shows a live camera feed, freezes one frame as a thumbnail sized to the
' picture box, and attaches it to a patient. The patient is either found through a web-service
' search or typed in as a new patient. Search fills a read-only display through SelectedPatient,
' and may load a stored photo into PatientImage while no photo has been taken. Save bundles the
' image and patient fields into a package, encrypts its file, starts the upload asynchronously and
' closes the form. The camera starts on Load, the photo button toggles between live and frozen
' views through IsPhotoTaken, and the shared video source is signalled to stop on save, cancel or
' close.
Imports AForge.Video
Imports AForge.Video.DirectShow

Public Class frmPhoto
#Region "Class Level Variables"
    ''' <summary>
    ''' Image that Save packages; it is set by TakePicture or by a stored photo in Search, and
    ''' disposed when the form closes.
    ''' </summary>
    Private mPatImage As Image
    ''' <summary>
    ''' Patient chosen by Search; Nothing means the fields describe a new patient typed by the user,
    ''' which switches both the display and Save into new-patient mode.
    ''' </summary>
    Private mobjPatient As SkateLib.Patient
    ''' <summary>
    ''' Starts False, matching the "Take Photo" caption that the photo button's click handler
    ''' toggles.
    ''' </summary>
    Private mflgIsPhotoTaken As Boolean = False
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: IsPhotoTaken
    'PURPOSE: Flag to indicate whether the user has used the camera yet, or if
    'they wish to go back and re-take a picture
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property IsPhotoTaken() As Boolean
        Get
            Return mflgIsPhotoTaken
        End Get
        Set(ByVal value As Boolean)
            mflgIsPhotoTaken = value
            ' Saving is offered only once a frame is frozen, and the same button doubles as the
            ' reset action, so tsbtnPhoto_Click reads this flag to choose between the two.
            tsbtnSave.Enabled = mflgIsPhotoTaken
            tsbtnPhoto.Text = IIf(mflgIsPhotoTaken, "Reset", "Take Photo")
        End Set
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: PatientImage
    'PURPOSE: Container for the selected Patient Image
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property PatientImage() As Image
        Get
            Return mPatImage
        End Get
        Set(ByVal value As Image)
            mPatImage = value

            ' With no image, the picture box falls back to picCamera's image instead of going
            ' blank.
            If mPatImage Is Nothing Then
                picPatient.Image = picCamera.Image
            Else
                picPatient.Image = mPatImage
            End If
        End Set
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: SelectedPatient
    'PURPOSE: Container for the selected Patient
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property SelectedPatient() As SkateLib.Patient
        Get
            Return mobjPatient
        End Get
        Set(ByVal value As SkateLib.Patient)
            mobjPatient = value
            ' Clearing the patient reopens the fields for entry, while a found patient locks them
            ' read-only.
            If mobjPatient Is Nothing Then
                ClearDisplay()
            Else
                SetDisplay()
            End If
        End Set
    End Property
#End Region
#Region "Private Methods"
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: ClearDisplay
    'PURPOSE: Clear the display for a new patient entry
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub ClearDisplay()
        txtPatFirstName.Text = ""
        txtPatLastName.Text = ""
        udtDOB.Value = Nothing
        txtPatAcctNo.Text = ""
        txtPatMRN.Text = ""
        udtAdmitDate.Value = Nothing
        txtPatFirstName.ReadOnly = False
        txtPatLastName.ReadOnly = False
        ' Editable date pickers replace the read-only date text boxes, the exact reverse of
        ' SetDisplay, so the two methods must be changed together when fields are added.
        udtDOB.Visible = True
        txtPatDOB.Visible = False
        txtPatAcctNo.ReadOnly = False
        txtPatMRN.ReadOnly = False
        udtAdmitDate.Visible = True
        txtPatAdmitDate.Visible = False
        txtPatLastName.Focus()
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: SetDisplay
    'PURPOSE: Display the current patient record selected
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub SetDisplay()
        If mobjPatient Is Nothing Then Exit Sub

        txtPatFirstName.ReadOnly = True
        txtPatLastName.ReadOnly = True
        ' Dates are shown in text boxes rather than the pickers so a found patient's dates cannot
        ' be edited.
        udtDOB.Visible = False
        txtPatDOB.Visible = True
        txtPatAcctNo.ReadOnly = True
        txtPatMRN.ReadOnly = True
        udtAdmitDate.Visible = False
        txtPatAdmitDate.Visible = True

        txtPatFirstName.Text = mobjPatient.FirstName
        txtPatLastName.Text = mobjPatient.LastName

        ' A date that fails ValidDate leaves both its picker and its text box untouched, so they
        ' keep whatever they held before.
        If SkateLib.Utilities.ValidDate(mobjPatient.DOB) Then
            udtDOB.Value = mobjPatient.DOB
            txtPatDOB.Text = mobjPatient.DOB.ToShortDateString
        End If
        txtPatAcctNo.Text = mobjPatient.AccountNumber
        txtPatMRN.Text = mobjPatient.MRN

        If SkateLib.Utilities.ValidDate(mobjPatient.AdmitDate) Then
            udtAdmitDate.Value = mobjPatient.AdmitDate
            txtPatAdmitDate.Text = mobjPatient.AdmitDate.ToShortDateString
        End If
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: Save
    'PURPOSE: Save the current photo to the server as a Photo Assignment
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub Save()
        ' Checks run in order (active user, captured image, patient data) and each failure exits
        ' before the camera is stopped or anything is written.
        Dim objPackage As SkateLib.SkatePackage
        Dim objDocument As SkateLib.CaptureDoc
        Dim strMsg As String = ""
        Dim objDel As basMain.UploadPackageDelegate

        'Verify credentials are still active
        If gobjCurrentUser.Active = False Then
            strMsg = "Your Trace credentials have been deactivated. Please contact your Trace administrator to reactivate."
            MessageBox.Show(strMsg, "GaltaTec", MessageBoxButtons.OK)
            Exit Sub
        End If

        'Verify the data
        If mPatImage Is Nothing Then
            strMsg = "You must first capture a picture to assign it to a patient. Use the ""Photo"" button to take a picture, and try again."
            MessageBox.Show(strMsg, "GaltaTec", MessageBoxButtons.OK)
            Exit Sub
        End If

        'Are we good to go ?
        If mobjPatient Is Nothing AndAlso VerifyPatientData(True) = False Then Exit Sub

        'Shut down the camera
        StopCamera(True)

        'Create a new package to contain the new photo assignment
        objPackage = New SkateLib.SkatePackage(gobjSettings.WorkingFolder, gobjLog)
        objPackage.CaptureType = SkateLib.SkatePackage.skCaptureTypes.PhotoAssign
        objPackage.PatientPhoto = mPatImage

        objDocument = New SkateLib.CaptureDoc(mPatImage)
        objPackage.DocumentList.Add(objDocument, -1)

        'Add the patient information
        If mobjPatient Is Nothing Then
            'This is a new patient
            objPackage.PhotoPatFirstName = txtPatFirstName.Text
            objPackage.PhotoPatLastName = txtPatLastName.Text
            objPackage.PhotoPatDOB = CDate(udtDOB.Value)
            ' A typed-in patient has no visit yet, so both visit IDs are sent as 0, while a found
            ' patient supplies its real IDs below.
            objPackage.PhotoHL7VisitID = 0
            objPackage.PhotoVisitID = 0
            objPackage.PhotoMimeType = "jpeg"
            objPackage.PhotoAccountNumber = txtPatAcctNo.Text
            objPackage.PhotoMRN = txtPatMRN.Text
            objPackage.PhotoAdmitDate = CDate(udtAdmitDate.Value)
        Else
            objPackage.PhotoPatFirstName = mobjPatient.FirstName
            objPackage.PhotoPatLastName = mobjPatient.LastName
            objPackage.PhotoPatDOB = mobjPatient.DOB
            objPackage.PhotoHL7VisitID = mobjPatient.HL7_VisitID
            objPackage.PhotoVisitID = mobjPatient.VisitID
            objPackage.PhotoMimeType = "jpeg"
            objPackage.PhotoAccountNumber = mobjPatient.AccountNumber
            objPackage.PhotoMRN = mobjPatient.MRN
            objPackage.PhotoAdmitDate = mobjPatient.AdmitDate
        End If

        'Add the remaining details
        objPackage.RHAID = gobjCurrentUser.RHAID
        objPackage.CaptureDate = Now
        objPackage.RHAName = gobjCurrentUser.RHAName
        objPackage.ServerID = gobjCurrentUser.ServerList.DefaultServer.ServerID
        objPackage.ServerName = gobjCurrentUser.ServerList.DefaultServer.ServerName
        ' Save writes the package file first; EncryptFile needs that file to exist, and the upload
        ' must start only after encryption.
        objPackage.Save()
        ' UploadPackage decrypts the package file, so it is encrypted as the capture dialog's are.
        EncryptFile(objPackage.PackageFilePath)

        'Begin the upload background process
        objDel = New basMain.UploadPackageDelegate(AddressOf basMain.UploadPackage)
        ' BeginInvoke runs UploadPackage on a thread-pool thread with no callback or state, so the
        ' form closes at once and no result of the upload is collected here.
        objDel.BeginInvoke(objPackage.PackageFilePath, False, Nothing, Nothing)

        'Close
        Me.Close()

    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: VerifyPatientData
    'PURPOSE: Ensure mandatory fields are completed before we save
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function VerifyPatientData(ByVal pShowPrompt As Boolean) As Boolean
        ' Only first name, last name and a valid DOB are required; account number, MRN and admit
        ' date may stay empty.
        Const ERROR_MSG As String = "All fields marked with ""*"" are required. Please complete the missing fields and try again."

        ' VB's Or evaluates all three conditions, so the DOB conversion runs even when a name is
        ' already empty.
        If txtPatFirstName.Text.Length = 0 _
        Or txtPatLastName.Text.Length = 0 _
        Or Not SkateLib.Utilities.ValidDate(CDate(udtDOB.Value)) Then

            ' pShowPrompt lets a caller test silently; Save always passes True so the user sees
            ' why nothing was saved.
            If pShowPrompt = True Then
                MessageBox.Show(ERROR_MSG, "GaltaTec - Patient Data Required")
            End If
            Return False
        End If

        Return True
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: Search
    'PURPOSE: Find the patient associated with this photo,
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub Search()
        ' Builds criteria from the entry fields, asks the service for matches, resolves one
        ' patient (via a chooser when several match) and shows it.
        Dim objDialog As frmSearchResults
        Dim objPatient As SkateLib.Patient
        Dim objSearch As SkateLib.Patient
        Dim objUL As SkateLib.Patients
        Dim strMsg As String = ""
        Dim img As Image

        'Verify credentials are still active
        If gobjCurrentUser.Active = False Then
            strMsg = "Your Trace credentials have been deactivated. Please contact your Trace administrator to reactivate."
            MessageBox.Show(strMsg, "GaltaTec", MessageBoxButtons.OK)
            Exit Sub
        End If
        'Setup the search criteria
        objSearch = New SkateLib.Patient
        ' Criteria come straight from the entry controls, with both pickers' values converted
        ' through CDate.
        objSearch.FirstName = txtPatFirstName.Text
        objSearch.LastName = txtPatLastName.Text
        objSearch.DOB = CDate(udtDOB.Value)
        objSearch.AccountNumber = txtPatAcctNo.Text
        objSearch.MRN = txtPatMRN.Text
        objSearch.AdmitDate = CDate(udtAdmitDate.Value)

        'Validate
        If VerifySearchCriteria(objSearch) = False Then
            strMsg = "You must first enter search criteria."
            MessageBox.Show(Me, strMsg, "GaltaTec", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        'Resolve the current ServerID
        objSearch.ServerID = gobjCurrentUser.ServerList.DefaultServer.ServerID
        objSearch.RHAID = gobjCurrentUser.RHAID

        'Ask the web service for the list of matching patients
        objUL = GetSearchResults(objSearch)

        ' GetSearchResults reports any error itself and returns Nothing.
        If objUL Is Nothing Then Exit Sub
        ' An empty list means the service answered with no matches, unlike Nothing, which means
        ' the call itself failed.
        If objUL.Count = 0 Then
            strMsg = "Your search did not match any patients."
            MessageBox.Show(Me, strMsg, "GaltaTec", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' When several patients match, a chooser decides; cancelling it leaves the current patient
        ' and display unchanged.
        If objUL.Count > 1 Then
            'We have to resolve which patient is the right one
            objDialog = New frmSearchResults
            Try
                objDialog.Initialize(objUL)
                objDialog.ShowDialog(Me)
                If objDialog.Canceled Then Exit Sub
                objPatient = objDialog.SelectedPatient
            Finally
                ' Finally disposes the chooser even when the Exit Sub inside Try runs.
                objDialog.Dispose()
            End Try
        Else
            ' Exactly one match is taken without asking.
            objPatient = objUL.Item(0)
        End If

        'Update the display
        If objPatient Is Nothing Then Exit Sub
        ' Assigning through the property rather than the field also locks the display via
        ' SetDisplay.
        Me.SelectedPatient = objPatient

        ' When no photo has been taken and a stored photo exists, it replaces mPatImage, and Save
        ' packages whatever mPatImage holds at that moment.
        img = basMain.GetPatientPhoto(objPatient.VisitID, objPatient.HL7_VisitID)
        If img Is Nothing = False AndAlso IsPhotoTaken = False Then
            Me.PatientImage = basMain.GetPatientPhoto(objPatient.VisitID, objPatient.HL7_VisitID)
        End If
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: VerifySearchCriteria
    'PURPOSE: Ensure we have something to search for
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function VerifySearchCriteria(ByVal pSearch As SkateLib.Patient) As Boolean
        ' Criteria are OR-ed together, so any single non-empty text field or a valid DOB is
        ' enough; for example, entering only an admit date returns False and Search shows its
        ' prompt.
        Dim flgVerified As Boolean = False
        Dim strMsg As String = ""

        flgVerified = flgVerified Or pSearch.LastName.Length > 0
        flgVerified = flgVerified Or pSearch.FirstName.Length > 0
        flgVerified = flgVerified Or pSearch.AccountNumber.Length > 0
        flgVerified = flgVerified Or pSearch.MRN.Length > 0
        flgVerified = flgVerified Or basUtilities.ValidDate(pSearch.DOB)
        flgVerified = flgVerified Or pSearch.InsuranceID.Length > 0

        Return flgVerified
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NAME: GetSearchResults
    'PURPOSE: Return a list of patients matching the search criteria
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function GetSearchResults(ByRef pSearch As SkateLib.Patient) As SkateLib.Patients
        ' The search travels as XML: the criteria are serialized with GetXMLOutput and encrypted,
        ' sent to SearchPatients, and the reply is decrypted and loaded into a new Patients
        ' collection.
        Dim objSvc As SkateClient.SkateServices.SkateServices
        Dim objHeader As SkateClient.SkateServices.SKInfoHeader
        Dim objReply As SkateLib.Patients
        Dim strReply As String = ""
        Dim flgError As Boolean = False
        Dim flgReportError As Boolean = False
        Dim objLFV As SkateLib.LoggerFieldValues

        Try
            'Ask the web service to execute the search
            objSvc = basUtilities.ResolveWebService(gobjCurrentUser.RHAID)

            strReply = basUtilities.Decrypt(objSvc.SearchPatients(basUtilities.Encrypt(pSearch.GetXMLOutput)))
            objReply = New SkateLib.Patients
            objReply.LoadXML(strReply)
        Catch ex As Exception
            ' Any failure in resolving, calling or parsing is reported to the user and yields
            ' Nothing rather than an exception; it is logged only when logging is on.
            objReply = Nothing
            If gflgLoggingOn = True Then gobjLog.WriteEntry(ex, Nothing)
            MessageBox.Show(Me, "The patient search could not be completed. Please try again.", "GaltaTec", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return objReply
    End Function
#End Region
#Region "Form Events"
    Private Sub tsbtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnSave.Click
        Save()
    End Sub

    Private Sub tsbtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnCancel.Click
        ' Cancelling stops the shared video source as well as hiding the live view, then closes
        ' without saving.
        StopCamera(True)
        Me.Close()
    End Sub

    Private Sub tsbtnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnFind.Click
        Search()
    End Sub

    Private Sub tsbtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnClear.Click
        ' Going through the property clears and unlocks the entry fields for a new patient.
        SelectedPatient = Nothing
    End Sub

    Private Sub tsbtnPhoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnPhoto.Click
        If IsPhotoTaken Then
            'We are going to reset
            StartCamera(False)
        Else
            'We are going to take a picture now
            TakePicture()
        End If
        ' The flag flips after acting, so each click alternates between freezing a frame and
        ' returning to the live view.
        IsPhotoTaken = Not IsPhotoTaken
    End Sub
    ''' <summary>
    ''' Only startup resolves the camera device and attaches the source; a reset (False) just shows
    ''' the live view again, since TakePicture left the stream running.
    ''' </summary>
    Private Sub StartCamera(ByVal pIsStartup As Boolean)
        vidPatient.Visible = True
        picPatient.Visible = False

        If pIsStartup = True Then
            ' Without a camera the method exits after the live-view control was already made
            ' visible, with no source attached to it.
            If mainForm.ResolveCameraDevice = False Then
                MessageBox.Show("Either a camera was not selected, or GaltaTec could not detect any connected cameras; photo capture failed.", "GaltaTec")
                Exit Sub
            End If

            'Set a low frame rate
            gobjVideoSource.DesiredFrameRate = 10

            vidPatient.VideoSource = gobjVideoSource
            vidPatient.Start()

        End If
    End Sub
    ''' <summary>
    ''' Hiding the live view always reveals the still picture; only a closing call also stops the
    ''' video source.
    ''' </summary>
    Private Sub StopCamera(ByVal pIsClosing As Boolean)
        vidPatient.Visible = False
        picPatient.Visible = True
        If pIsClosing = True Then
            CloseVideoSource()
        End If
    End Sub
    Private Sub TakePicture()
        ' The frame is scaled into a new thumbnail before the bitmap is disposed, so PatientImage
        ' does not depend on bmp afterwards.
        Dim bmp As Bitmap = vidPatient.GetCurrentVideoFrame()

        ' When no frame is available PatientImage becomes Nothing, so the picture box shows
        ' picCamera's image and Save refuses for lack of a photo.
        PatientImage = ResolveImage(bmp)
        If bmp Is Nothing = False Then bmp.Dispose()
        StopCamera(False)
    End Sub
    ''' <summary>
    ''' SignalToStop asks the source to stop without waiting for it; any exception here is discarded
    ''' so closing can continue.
    ''' </summary>
    Private Sub CloseVideoSource()
        Try
            If gobjVideoSource Is Nothing = False Then
                If gobjVideoSource.IsRunning = True Then
                    gobjVideoSource.SignalToStop()
                    ' The global reference is cleared only when the source was running.
                    gobjVideoSource = Nothing
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Scales the frame to exactly the picture box size, ignoring aspect ratio: a 640x480 frame in
    ''' a 320x320 box becomes a stretched 320x320 image.
    ''' </summary>
    Private Function ResolveImage(ByVal pImage As Image) As Image
        Dim img As Image
        Dim imageWidth As Integer = 0
        Dim imageHeight As Integer = 0
        Dim imageResult As Boolean = False
        Dim myCallback As Image.GetThumbnailImageAbort

        myCallback = New Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)

        If pImage Is Nothing Then
            Return Nothing
        Else
            ' GetThumbnailImage requires an abort delegate and a callback-data pointer, which is
            ' why ThumbnailCallback and IntPtr.Zero are passed.
            img = pImage.GetThumbnailImage(picPatient.Width, picPatient.Height, myCallback, IntPtr.Zero)
            Return img
        End If
    End Function
    ''' <summary>
    ''' Exists only to satisfy the GetThumbnailImageAbort delegate; returning False means never
    ''' abort.
    ''' </summary>
    Private Function ThumbnailCallback() As Boolean
        Return False
    End Function
    ''''''''''''''''''''''''''''''''''T e x t    K e y  D o w n'''''''''''''' 
    Private Sub txtPatFirstName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPatFirstName.KeyDown
        ' Enter in any entry field runs the same Search as the Find button.
        If e.KeyCode = Keys.Enter Then Search()
    End Sub

    Private Sub txtPatLastName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPatLastName.KeyDown
        If e.KeyCode = Keys.Enter Then Search()
    End Sub

    Private Sub udtDOB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles udtDOB.KeyDown
        If e.KeyCode = Keys.Enter Then Search()
    End Sub

    Private Sub txtPatAcctNo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPatAcctNo.KeyDown
        If e.KeyCode = Keys.Enter Then Search()
    End Sub

    Private Sub txtPatMRN_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPatMRN.KeyDown
        If e.KeyCode = Keys.Enter Then Search()
    End Sub

    Private Sub udtAdmitDate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles udtAdmitDate.KeyDown
        If e.KeyCode = Keys.Enter Then Search()
    End Sub

    ''' <summary>
    ''' Stops the video source again so closing by any route, including the window's close box,
    ''' releases the camera; a failed image dispose, such as when mPatImage is Nothing, is
    ''' discarded.
    ''' </summary>
    Private Sub frmPhoto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        CloseVideoSource()
        Try
            mPatImage.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Startup mode resolves the camera and attaches the video source before the live view begins.
    ''' </summary>
    Private Sub frmPhoto_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        StartCamera(True)
    End Sub
#End Region
End Class
