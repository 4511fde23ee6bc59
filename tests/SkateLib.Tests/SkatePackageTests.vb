Imports System.Drawing

Public Class SkatePackageTests

    ''' <summary>
    ''' Writes a printer group file as the capture client does for each print job.
    ''' </summary>
    Private Shared Function WriteGroupFile(ByVal dir As TempFolder, ByVal name As String, ByVal pages As Integer, ByVal image As Byte()) As String
        Dim imagePath As String = dir.File(name & ".pdf")
        File.WriteAllBytes(imagePath, image)
        Dim groupPath As String = dir.File(name & ".grp")
        File.WriteAllText(groupPath, "[GaltaTec]" & vbCrLf & "Image Format=PDF" & vbCrLf & _
            "Document name=" & name & ".doc" & vbCrLf & "Total number of pages=" & pages & vbCrLf & _
            "Print status=Printing finished successfully" & vbCrLf & "[Page 1]" & vbCrLf & _
            "FileName=" & imagePath & vbCrLf & "TextFileName=" & vbCrLf)
        Return groupPath
    End Function

    <Fact>
    Public Sub PackageWithPatientsAndTwoPrintJobsIsSavedAndReadBack()
        Using dir As New TempFolder
            Dim log As New Logger(dir.Path, 100)
            Dim first As Byte() = {1, 2, 3, 4}
            Dim second As Byte() = {9, 8, 7}
            Dim pkg As New SkatePackage(dir.Path, log)
            pkg.TrackNo = 42
            Dim doc As New CaptureDoc(WriteGroupFile(dir, "letter", 2, first))
            Assert.Equal("Printing finished successfully", doc.PrintStatus)
            pkg.DocumentList.Add(doc)
            pkg.DocumentList.Add(New CaptureDoc(WriteGroupFile(dir, "report", 3, second)))
            Dim pat As Patient = pkg.PatientList.Add()
            pat.LastName = "Doe"
            pat.FirstName = "Jane"
            pat.MRN = "M-1"
            pat.CustomFields.Add(5, "T", "Ward", "", True, "East")
            pkg.PatientList.Add().LastName = "Roe"

            pkg.Save()

            Dim back As New SkatePackage(dir.Path, pkg.PackageFilePath, log)
            Assert.Equal(42, back.TrackNo)
            Assert.Equal(2, back.PatientList.Count)
            Assert.Equal("Jane", back.PatientList.Item(0).FirstName)
            Assert.Equal("M-1", back.PatientList.Item(0).MRN)
            Assert.Equal("Roe", back.PatientList.Item(1).LastName)
            Dim field As cCustomField = back.PatientList.Item(0).CustomFields.Item(0)
            Assert.Equal(5, field.FieldID)
            Assert.Equal("Ward", field.FieldName)
            Assert.True(field.Required)
            Assert.Equal("East", field.ActualValue)
            Assert.Equal(2, back.DocumentList.Count)
            Assert.Equal("report.doc", back.DocumentList.Item(1).SourcePath)
            Assert.Equal(5, back.DocumentList.TotalPages)
            back.ExtractImageFile(dir.File("out1"), SkatePackage.skFileTypes.ImageFile)
            Assert.Equal(first, File.ReadAllBytes(dir.File("out1")))

            ' The second document's file carries its own image, and no patients.
            Dim secondFile As String = pkg.DocumentList.Item(1).PackageFilePath
            Dim other As New SkatePackage(log)
            Assert.True(other.LoadXML(File.ReadAllText(secondFile)))
            Assert.Equal(1, other.DocumentOrdPosition)
            Assert.Equal(0, other.PatientList.Count)
            other.ExtractImageFile(dir.File("out2"), SkatePackage.skFileTypes.ImageFile)
            Assert.Equal(second, File.ReadAllBytes(dir.File("out2")))
        End Using
    End Sub

    <Fact>
    Public Sub NetPrintPackageKeepsAFileForEachDocument()
        Using dir As New TempFolder
            Dim log As New Logger(dir.Path, 100)
            Dim pkg As New SkatePackage(dir.Path, log)
            pkg.CaptureType = SkatePackage.skCaptureTypes.NETPrint
            pkg.DocumentList.Add(New CaptureDoc(WriteGroupFile(dir, "letter", 1, {1})))
            pkg.DocumentList.Add(New CaptureDoc(WriteGroupFile(dir, "report", 1, {2})))
            pkg.PatientList.Add().LastName = "Doe"

            pkg.Save()

            Assert.NotEqual(pkg.DocumentList.Item(0).PackageFilePath, pkg.DocumentList.Item(1).PackageFilePath)
            Dim back As New SkatePackage(dir.Path, pkg.DocumentList.Item(0).PackageFilePath, log)
            Assert.Equal("Doe", back.PatientList.Item(0).LastName)
        End Using
    End Sub

    <Fact>
    Public Sub PhotoAssignmentPackageEmbedsItsPhoto()
        Using dir As New TempFolder
            Dim log As New Logger(dir.Path, 100)
            Dim photo As New Bitmap(8, 6)
            Dim pkg As New SkatePackage(dir.Path, log)
            pkg.CaptureType = SkatePackage.skCaptureTypes.PhotoAssign
            pkg.PatientPhoto = photo
            pkg.DocumentList.Add(New CaptureDoc(photo), -1)
            pkg.Save()

            Dim back As New SkatePackage(dir.Path, pkg.PackageFilePath, log)
            Dim image As Image = Utilities.ByteArrayToImage(back.ExtractImageBytes())
            Assert.Equal(8, image.Width)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentListInsertsMovesAndRemovesByPosition()
        Dim list As New CaptureDocList
        list.Add(SkatePackage.skCaptureTypes.PDFPrint, Now, 1, "a", "", "", "success", "a", "", -1)
        list.Add(SkatePackage.skCaptureTypes.PDFPrint, Now, 2, "b", "", "", "success", "b", "", -1)
        list.Add(SkatePackage.skCaptureTypes.PDFPrint, Now, 4, "c", "", "", "success", "c", "", 0)
        Assert.Equal("c", list.Item(0).DocumentName)

        list.Move(0, 1)
        Assert.Equal("a", list.Item(0).DocumentName)
        Assert.Equal("c", list.Item(1).DocumentName)

        list.Remove(1)
        Assert.Equal(2, list.Count)
        Assert.Equal(3, list.TotalPages)
    End Sub

End Class
