Public Class PayloadTests

    <Fact>
    Public Sub PatientXmlRoundTrip()
        Dim pat As New Patient(11, 22, "Doe", "Jane", "A-9", "M-1", New Date(1970, 5, 6), New Date(2020, 1, 2), "Payer", "INS", "S1")
        Dim back As New Patient
        Assert.True(back.LoadXML(pat.GetXMLOutput()))
        Assert.Equal(11, back.HL7_VisitID)
        Assert.Equal(22, back.VisitID)
        Assert.Equal("Doe", back.LastName)
        Assert.Equal("A-9", back.AccountNumber)
        Assert.Equal(New Date(1970, 5, 6), back.DOB)
        Assert.Equal("INS", back.InsuranceID)
        Assert.Equal("S1", back.SiteID)
    End Sub

    <Fact>
    Public Sub PatientsXmlRoundTrip()
        Dim pats As New Patients
        pats.Add(0, 3, "Doe", "Jane", "A-1", "M-1", "P", "I", New Date(1980, 1, 1), New Date(2021, 3, 4), "S")
        pats.Add(0, 4, "Roe", "Rick", "A-2", "M-2", "P", "I", New Date(1981, 2, 2), New Date(2021, 3, 5), "S")
        Dim back As New Patients
        Assert.True(back.LoadXML(pats.GetXMLOutput()))
        Assert.Equal(2, back.Count)
        Assert.Equal("Rick", back.Item(1).FirstName)
        Assert.Equal(4, back.Item(1).VisitID)
    End Sub

    <Fact>
    Public Sub PatientCloneCopiesTheCustomFields()
        Dim pat As New Patient
        pat.LastName = "Doe"
        pat.CustomFields.Add(1, "S", "Unit", "", False, "ICU").CustomFieldValues.Add("ICU")
        Dim copy As Patient = pat.Clone()
        copy.CustomFields.Item(0).ActualValue = "ER"
        Assert.Equal("ICU", pat.CustomFields.Item(0).ActualValue)
        Assert.Equal("ICU", copy.CustomFields.Item(0).CustomFieldValues.Item(0))
    End Sub

    <Fact>
    Public Sub PatientCloneKeepsTheCommentsPagesAndOrigin()
        Dim pat As New Patient(11, 22, "Doe", "Jane", "A-9", "M-1", New Date(1970, 5, 6), New Date(2020, 1, 2), "Payer", "INS", "S1")
        pat.Comments = "Allergic to latex"
        pat.PageRange = "1-2"
        pat.AssignedPages = "1,2"
        pat.PatientIndex = 3
        pat.ServerID = 4
        pat.RHAID = "1001"
        Dim copy As Patient = pat.Clone()
        Assert.Equal({"Allergic to latex", "1-2", "1,2", "3", "4", "1001", "S1"}, {copy.Comments, copy.PageRange, copy.AssignedPages, copy.PatientIndex.ToString, copy.ServerID.ToString, copy.RHAID, copy.SiteID})
    End Sub

    <Fact>
    Public Sub NoteXmlRoundTrip()
        Dim id As Guid = Guid.NewGuid
        Dim note As New cNote(id, 3, "U1", "Subject", "Body text")
        Dim back As New cNote
        Assert.True(back.LoadXML(note.GetXMLOutput()))
        Assert.Equal(id, back.NoteID)
        Assert.Equal(3, back.NoteTypeID)
        Assert.Equal("Body text", back.Body)
    End Sub

    <Fact>
    Public Sub FileListXmlRoundTrip()
        Dim list As New SKFileList
        Dim info As SKFileInfo = list.Add()
        info.FileName = "SkateClient.exe"
        info.FileSize = 1234
        info.Version = "8.1.2.3"
        info.Required = True
        Dim back As New SKFileList
        Assert.True(back.LoadXML(list.GetXMLOutput()))
        Assert.Equal(1, back.Count)
        Assert.Equal("SkateClient.exe", back.Item(0).FileName)
        Assert.Equal(1234, back.Item(0).FileSize)
        Assert.Equal(2, back.Item(0).VersionRevision)
        Assert.True(back.Item(0).Required)
    End Sub

    <Fact>
    Public Sub IniReaderFindsEntriesBySectionIgnoringCase()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            File.WriteAllText(path, "[GaltaTec]" & vbCrLf & "Total number of pages=3" & vbCrLf & "[Page 1]" & vbCrLf & "FileName=c:\a.pdf" & vbCrLf)
            Dim ini As New IniReader(path)
            Assert.True(ini.Read())
            Assert.Equal("3", ini.GetValue("galtatec", "TOTAL NUMBER OF PAGES"))
            Assert.Equal("c:\a.pdf", ini.GetValue("Page 1", "FileName"))
            Assert.Equal("", ini.GetValue("Page 1", "TextFileName"))
        Finally
            File.Delete(path)
        End Try
        Assert.False(New IniReader(path).Read())
    End Sub

    <Fact>
    Public Sub BlackListMatchesListedNumbersOnly()
        Dim list As New cBlackList
        list.Add("5551234")
        Assert.True(list.FaxNumberExists("5551234"))
        Assert.False(list.FaxNumberExists("5559999"))
    End Sub

End Class
