Imports System.Threading
Imports System.Drawing

''' <summary>
''' The capture jobs of a single-user client (user 1001, server 1) against the stand-in server: a
''' print job through the capture printer into the capture dialog, saved and uploaded; append;
''' required fields; cover-sheet notes; scan; photo; failover; track-number blocks.
''' </summary>
<Collection("client")>
Public Class CaptureTests
    Implements IDisposable

    Private ReadOnly mobjEnv As StandIn
    Private ReadOnly mobjContext As SynchronizationContext = SynchronizationContext.Current

    Public Sub New(ByVal pEnv As StandIn)
        mobjEnv = pEnv
        mobjEnv.ResetSettings()
        File.Delete(mobjEnv.SingleProfile)
        Directory.CreateDirectory(Spool)
        For Each f As String In Directory.GetFiles(gobjSettings.TrackNoDir).Concat(Directory.GetFiles(gobjSettings.FailureDir)).Concat(Directory.GetFiles(Spool))
            File.Delete(f)
        Next
        gobjCurrentUser = New cUserSingle
        Using answer = DialogAnswerer.Press(DialogResult.OK)
            gobjCurrentUser.Login(StandIn.Credentials("1001", "skate1001"))
        End Using
        ' Main fetches the track-number blocks at start.
        PollTNBlocks()
        ' The printer's events come on the main form's thread, as under Application.Run.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        mainForm = New frmMain()
        mainForm.Initialize()
    End Sub

    <Fact>
    Public Sub PrintJobIsSavedAndUploadedWithThePatientEntered()
        Dim dialog As frmDialog = PrintAndWait("Discharge summary")
        Dim trackNo As Integer = dialog.SkateItem.TrackNo
        Assert.True(trackNo > 0)

        SendWithPatient(dialog)

        Dim stored As SkateLib.SkatePackage = StoredPackage(trackNo.ToString())
        Assert.Equal("Rivera", stored.PatientList.Item(0).LastName)
        Assert.Equal("1001", stored.RHAID)
        Assert.Equal(1, stored.ServerID)
        Assert.Null(gobjDiagForm)
    End Sub

    <Fact>
    Public Sub AppendModeAddsTheSecondPrintJob()
        Dim dialog As frmDialog = PrintAndWait("First document")
        Assert.True(dialog.AppendMode)
        Dim trackNo As Integer = dialog.SkateItem.TrackNo

        Print("Second document")
        WaitFor(Function() dialog.DocumentList.Count = 2)

        Assert.Same(dialog, gobjDiagForm)
        Assert.Equal("2", dialog.tslblDocCount.Text)
        SendWithPatient(dialog)

        ' Each document is uploaded in a file of its own, in parallel; the server keeps both.
        Assert.Equal(0, StoredPackage(trackNo.ToString()).DocumentOrdPosition)
        Dim second As SkateLib.SkatePackage = StoredPackage(trackNo & "_1")
        Assert.Equal(1, second.DocumentOrdPosition)
        Assert.Equal(trackNo, second.TrackNo)
        Assert.NotEmpty(second.ExtractImageBytes())
        Assert.Null(gobjDiagForm)
    End Sub

    <Fact>
    Public Sub EmptyRequiredFieldIsRefused()
        Dim dialog As frmDialog = PrintAndWait("Lab results")

        dialog.txtPatFirstName.Text = "Maria"
        Using answer = DialogAnswerer.Press(DialogResult.OK)
            dialog.tsbtnSavePatient.PerformClick()
            Assert.Equal({"GaltaTec"}, answer.Captions)
        End Using

        Assert.Equal(0, dialog.SkateItem.PatientList.Count)
        CancelDialog(dialog)
    End Sub

    <Fact>
    Public Sub CancelGivesTheTrackNumberBackAndDeletesTheFiles()
        Dim dialog As frmDialog = PrintAndWait("Cancelled document")
        Dim trackNo As Integer = dialog.SkateItem.TrackNo
        Dim pdf As String = dialog.CurrentDoc.ImageFilePath

        CancelDialog(dialog)

        Assert.False(File.Exists(pdf))
        Assert.Equal(trackNo, gobjCurrentUser.ServerList.DefaultServer.TrackNoList.GetNextTrackNo())
    End Sub

    <Fact>
    Public Sub CoversheetNoteIsAddedChangedAndDeletedAtTheServer()
        Dim notes As SkateLib.cNotes = gobjCurrentUser.ServerList.DefaultServer.CoversheetNotes
        Dim form As New frmCSNotes
        form.Initialize(notes)
        form.Show()

        Using answer = EditNote("Lab request", "Please fax the results.")
            form.cmdAdd.PerformClick()
        End Using
        Assert.Contains("Subject=""Lab request""", ServerNotes())

        form.lstNotes.SelectedIndex = notes.Count - 1
        Using answer = EditNote("Lab request", "Results by noon.")
            form.cmdEdit.PerformClick()
        End Using
        Assert.Contains("Body=""Results by noon.""", ServerNotes())

        Using answer = DialogAnswerer.Press(DialogResult.Yes)
            form.cmdDelete.PerformClick()
        End Using
        Assert.DoesNotContain("Lab request", ServerNotes())
        form.Close()
    End Sub

    <Fact>
    Public Sub ScanArrivesAsACapture()
        Dim source As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "scanner", "Test Scanner")
        Directory.CreateDirectory(source)
        For page As Integer = 1 To 2
            Using bmp As New Bitmap(200, 260)
                bmp.Save(Path.Combine(source, "page" & page & ".png"), Imaging.ImageFormat.Png)
            End Using
        Next
        gobjTwain = New DTI.ImageMan.Twain.TwainControl

        Using answer = DialogAnswerer.Press(DialogResult.OK)
            TrayItem("Scan...").PerformClick()
            Assert.Empty(answer.Captions)
        End Using
        ' The job starts PXPrintBoot.exe from Application.StartupPath, which under the test runner is
        ' the runner's folder; it is started here from beside SkateClient.exe with the scan file.
        Dim scan As String = Directory.GetFiles(gobjSettings.WorkingFolder, "scan*.tif").Single()
        Process.Start("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PXPrintBoot.exe") & """ """ & scan & """").WaitForExit()
        WaitFor(Function() gobjDiagForm IsNot Nothing AndAlso gobjDiagForm.DocumentList.Count = 1)

        Assert.Equal(2, gobjDiagForm.CurrentDoc.NumPages)
        CancelDialog(gobjDiagForm)
        Directory.Delete(source, True)
    End Sub

    <Fact>
    Public Sub PhotoPackageCarriesItsPhoto()
        Dim camera As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "camera")
        Directory.CreateDirectory(camera)
        Using bmp As New Bitmap(320, 240)
            bmp.Save(Path.Combine(camera, "Test Camera.png"), Imaging.ImageFormat.Png)
        End Using

        TrayItem("Photo Capture...").PerformClick()
        Dim photo As frmPhoto = Application.OpenForms.OfType(Of frmPhoto)().Single()
        photo.txtPatLastName.Text = "Garcia"
        photo.tsbtnFind.PerformClick()
        ' The search shows the photo the server keeps for the patient's visit.
        Assert.NotNull(photo.PatientImage)

        WaitFor(Function() photo.vidPatient.GetCurrentVideoFrame() IsNot Nothing)
        Using answer = DialogAnswerer.Press(DialogResult.OK)
            photo.tsbtnPhoto.PerformClick()
            photo.tsbtnSave.PerformClick()
        End Using

        Dim stored As SkateLib.SkatePackage = StoredPackage("photo-*")
        Assert.Equal(SkateLib.SkatePackage.skCaptureTypes.PhotoAssign, stored.CaptureType)
        Assert.Equal("Garcia", stored.PhotoPatLastName)
        Assert.Equal(7001, stored.PhotoVisitID)
        Assert.Equal(New Date(2026, 11, 2, 9, 30, 0), stored.PhotoAdmitDate)
        Assert.NotEmpty(stored.ExtractImageBytes())
        Directory.Delete(camera, True)
    End Sub

    <Fact>
    Public Sub FailedUploadGoesToFailoverAndTheNextPollUploadsIt()
        Dim url As String = gobjCurrentUser.WSURL
        Dim package As New SkateLib.SkatePackage(gobjSettings.WorkingFolder, gobjLog)
        package.DocumentList.Add()
        package.TrackNo = gobjCurrentUser.ServerList.DefaultServer.TrackNoList.GetNextTrackNo()
        package.Save()
        EncryptFile(package.PackageFilePath)

        gobjCurrentUser.WSURL = "http://127.0.0.1:9/skateservices/skateservices.asmx"
        UploadPackage(package.PackageFilePath, False)
        Assert.True(File.Exists(gobjSettings.FailureDir & package.PackageFileName))
        WaitFor(Function() alertForm IsNot Nothing AndAlso alertForm.Visible)
        alertForm.Close()

        gobjCurrentUser.WSURL = url
        mainForm.tmrPackagePoll.Interval = 100
        Assert.Equal(package.TrackNo, StoredPackage(package.TrackNo.ToString()).TrackNo)
        Assert.False(File.Exists(gobjSettings.FailureDir & package.PackageFileName))
    End Sub

    <Fact>
    Public Sub APackageFileThatDoesNotDecryptIsKeptAsItWas()
        Dim path As String = IO.Path.Combine(gobjSettings.WorkingFolder, "plain-package.xml")
        File.WriteAllText(path, "<SkateItem/>")
        Assert.ThrowsAny(Of FormatException)(Sub() DecryptFile(path))
        Assert.Equal("<SkateItem/>", File.ReadAllText(path))
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub TrackNumberBlockIsFetchedAndUsed()
        Dim server As cServer = gobjCurrentUser.ServerList.DefaultServer
        Dim counter As String = Path.Combine(mobjEnv.Root, "data", "tncounter.txt")

        Assert.True(server.TrackNoList.Count >= gobjSettings.MinTrackNoCount)
        Dim first As Integer = server.TrackNoList.GetNextTrackNo()
        Assert.True(first > 0 AndAlso first < CInt(File.ReadAllText(counter).Trim()))

        ' A fresh start reads the numbers left from the block file.
        Dim nextStart As New cUserSingle
        nextStart.Login()
        Assert.Equal(first + 1, nextStart.ServerList.DefaultServer.TrackNoList.GetNextTrackNo())
    End Sub

#Region "Helpers"

    Private Shared ReadOnly Spool As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "printer", "spool")

    ''' <summary>Prints a text document to the capture printer (its spool folder).</summary>
    Private Shared Sub Print(ByVal pText As String)
        Dim target As String = Path.Combine(Spool, Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(target & ".tmp", pText)
        File.Move(target & ".tmp", target)
    End Sub

    Private Shared Function PrintAndWait(ByVal pText As String) As frmDialog
        Print(pText)
        WaitFor(Function() gobjDiagForm IsNot Nothing AndAlso gobjDiagForm.DocumentList.Count = 1)
        Return gobjDiagForm
    End Function

    ''' <summary>Pumps the form's messages until the condition holds (at most 30 seconds).</summary>
    Private Shared Sub WaitFor(ByVal pCondition As Func(Of Boolean))
        Dim until As DateTime = DateTime.Now.AddSeconds(30)
        Do Until pCondition()
            If DateTime.Now > until Then Throw New TimeoutException("The capture job did not get there in time.")
            Application.DoEvents()
            Thread.Sleep(50)
        Loop
    End Sub

    Private Shared Sub FillRequiredCustomFields(ByVal pDialog As frmDialog)
        For i As Integer = 0 To pDialog.CustomFields.Count - 1
            Dim box = TryCast(pDialog.CustomFields.Item(i).FieldControl, TextBox)
            If box IsNot Nothing Then box.Text = "42"
        Next
    End Sub

    ''' <summary>Enters patient Maria Rivera and the required fields, saves the patient and sends the capture.</summary>
    Private Shared Sub SendWithPatient(ByVal pDialog As frmDialog)
        pDialog.txtPatLastName.Text = "Rivera"
        pDialog.txtPatFirstName.Text = "Maria"
        FillRequiredCustomFields(pDialog)
        Using answer = DialogAnswerer.Press(DialogResult.OK)
            pDialog.tsbtnSavePatient.PerformClick()
            pDialog.tsbtnSave.PerformClick()
        End Using
    End Sub

    Private Shared Sub CancelDialog(ByVal pDialog As frmDialog)
        Using answer = DialogAnswerer.Press(DialogResult.OK)
            pDialog.tsbtnCancel.PerformClick()
        End Using
    End Sub

    ''' <summary>The package the server stored under the name (a track number), once it is there.</summary>
    Private Function StoredPackage(ByVal pName As String) As SkateLib.SkatePackage
        Dim folder As String = Path.Combine(mobjEnv.Root, "data", "packages")
        Dim found As String() = {}
        WaitFor(Function()
                    found = If(Directory.Exists(folder), Directory.GetFiles(folder, pName & ".xml"), New String() {})
                    Return found.Length > 0
                End Function)
        Dim package As New SkateLib.SkatePackage(gobjLog)
        package.LoadXML(File.ReadAllText(found(0)))
        Return package
    End Function

    Private Function ServerNotes() As String
        Return File.ReadAllText(Path.Combine(mobjEnv.Root, "data", "notes.xml"))
    End Function

    ''' <summary>Fills the note editor with the subject and body and presses OK; other dialogs get Yes.</summary>
    Private Shared Function EditNote(ByVal pSubject As String, ByVal pBody As String) As DialogAnswerer
        Return New DialogAnswerer(
            Sub(f)
                Dim edit = TryCast(f, frmCSNotesEdit)
                If edit Is Nothing Then
                    f.DialogResult = DialogResult.Yes
                Else
                    edit.txtSubject.Text = pSubject
                    edit.txtBody.Text = pBody
                    edit.cmdOK.PerformClick()
                End If
            End Sub)
    End Function

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf f Is frmDialog OrElse TypeOf f Is frmPhoto Then f.Dispose()
        Next
        gobjDiagForm = Nothing
        CloseMainForm()
        SynchronizationContext.SetSynchronizationContext(mobjContext)
    End Sub

End Class
