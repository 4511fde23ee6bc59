' Stand-in for the SkateServices server's databases: the data files in the stand-in's data folder
' (users.xml, servers.xml, patients.xml, notes.xml, tncounter.txt, photos/, packages/, update/).
Imports System.Xml

Public Module SkateStore

    Private mobjLog As SkateLib.Logger

    ''' <summary>The data folder the host hands the site (AsmxHost's third argument).</summary>
    Public ReadOnly Property DataFolder() As String
        Get
            Return CStr(AppDomain.CurrentDomain.GetData("DataFolder"))
        End Get
    End Property

    Public ReadOnly Property Log() As SkateLib.Logger
        Get
            SyncLock mobjLock
                If mobjLog Is Nothing Then mobjLog = New SkateLib.Logger(DataFolder, 1024, "skateservices.log")
                Return mobjLog
            End SyncLock
        End Get
    End Property
    Private ReadOnly mobjLock As New Object
    Private Const ENCRYPTION_KEY As String = "ENCRYPTION_KEY_PLACEHOLDER"
    Private Const TN_BLOCK_SIZE As Integer = 50

#Region "Encryption (the capture client's key)"
    Public Function Encrypt(ByVal pStr As String) As String
        If String.IsNullOrEmpty(pStr) Then Return ""
        Dim lobjSym As New AutoLib.Encryption.Symmetric(AutoLib.Encryption.Symmetric.Provider.Rijndael, True)
        Return lobjSym.Encrypt(New AutoLib.Encryption.Data(pStr), New AutoLib.Encryption.Data(ENCRYPTION_KEY)).ToBase64
    End Function

    Public Function Decrypt(ByVal pStr As String) As String
        If String.IsNullOrEmpty(pStr) Then Return ""
        Dim lobjSym As New AutoLib.Encryption.Symmetric(AutoLib.Encryption.Symmetric.Provider.Rijndael, True)
        Dim lobjData As New AutoLib.Encryption.Data
        lobjData.Base64 = pStr
        Return lobjSym.Decrypt(lobjData, New AutoLib.Encryption.Data(ENCRYPTION_KEY)).ToString
    End Function
#End Region

#Region "Files"
    Public Function DataPath(ByVal ParamArray pParts() As String) As String
        Dim lstrPath As String = DataFolder
        For Each lstrPart As String In pParts
            lstrPath = Path.Combine(lstrPath, lstrPart)
        Next
        Return lstrPath
    End Function

    Public Function LoadDoc(ByVal pName As String) As XmlDocument
        Dim lobjDoc As New XmlDocument
        lobjDoc.Load(DataPath(pName))
        Return lobjDoc
    End Function
#End Region

#Region "Users and servers"
    Public Function FindUser(ByVal pRHAID As String) As XmlElement
        If String.IsNullOrEmpty(pRHAID) Then Return Nothing
        For Each lobjUser As XmlElement In LoadDoc("users.xml").SelectNodes("/Users/User")
            If lobjUser.GetAttribute("RHAID") = pRHAID Then Return lobjUser
        Next
        Return Nothing
    End Function

    Public Function FindServer(ByVal pServerID As Integer) As XmlElement
        For Each lobjServer As XmlElement In LoadDoc("servers.xml").SelectNodes("/Servers/Server")
            If CInt(lobjServer.GetAttribute("ID")) = pServerID Then Return lobjServer
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' True when the user exists and the server is one of the user's servers.
    ''' </summary>
    Public Function UserHasServer(ByVal pUser As XmlElement, ByVal pServerID As Integer) As Boolean
        If pUser Is Nothing Then Return False
        Return pUser.SelectSingleNode("Server[@ID='" & pServerID & "']") IsNot Nothing
    End Function

    Public Function GetNamedValue(ByVal pUser As XmlElement, ByVal pElement As String, ByVal pName As String) As String
        For Each lobjItem As XmlElement In pUser.SelectNodes(pElement)
            If String.Equals(lobjItem.GetAttribute("Name"), pName, StringComparison.OrdinalIgnoreCase) Then Return lobjItem.GetAttribute("Value")
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The user's profile as SkateLib's server-side user package (cUserRP8) writes it; the service
    ''' URL is the one the request came to.
    ''' </summary>
    Public Function BuildUserXML(ByVal pUser As XmlElement, ByVal pServiceURL As String) As String
        Dim lobjUser As New SkateLib.cUserRP8(Nothing, Nothing, False)
        lobjUser.RHAID = pUser.GetAttribute("RHAID")
        lobjUser.RHAName = pUser.GetAttribute("FirstName") & " " & pUser.GetAttribute("LastName")
        lobjUser.HomeTeam = pUser.GetAttribute("HomeTeam")
        lobjUser.Active = (pUser.GetAttribute("Active").ToUpper() = "Y")
        lobjUser.PassPhrase = pUser.GetAttribute("Password")
        lobjUser.WSURL = pServiceURL
        lobjUser.WSTimeout = SkateLib.Utilities.StringToInt(pUser.GetAttribute("WSTimeout"))
        lobjUser.AllowFailover = SkateLib.Utilities.StringToBool(GetNamedValue(pUser, "Flag", "ALLOWFAILOVER"))
        lobjUser.AllowHomeMode = SkateLib.Utilities.StringToBool(GetNamedValue(pUser, "Flag", "ALLOWHOMEMODE"))
        lobjUser.AllowExport = SkateLib.Utilities.StringToBool(GetNamedValue(pUser, "Flag", "ALLOWEXPORT"))
        lobjUser.IsPatientIndexingRequired = SkateLib.Utilities.StringToBool(GetNamedValue(pUser, "Flag", "PATIENTINDEXINGREQUIRED"))

        Dim lobjNotes As XmlDocument = LoadDoc("notes.xml")
        For Each lobjRef As XmlElement In pUser.SelectNodes("Server")
            Dim lintID As Integer = CInt(lobjRef.GetAttribute("ID"))
            Dim lobjData As XmlElement = FindServer(lintID)
            If lobjData Is Nothing Then Continue For
            Dim lobjServer As SkateLib.cServerRP8 = lobjUser.ServerList.Add(lintID, lobjData.GetAttribute("Name"), lobjData.GetAttribute("MachineName"), SkateLib.Utilities.StringToBool(lobjRef.GetAttribute("Default")))
            lobjServer.UploadDir = lobjData.GetAttribute("UploadDir")
            lobjServer.FaxCertEquipped = SkateLib.Utilities.StringToBool(lobjData.GetAttribute("FaxCertEquipped"))
            lobjServer.StandardFields = New SkateLib.cStandardFields
            If lobjServer.IsDefault Then lobjUser.DefaultServerID = lintID
            For Each lobjTeam As XmlElement In lobjData.SelectNodes("Team")
                lobjServer.TeamList.Add(lobjTeam.GetAttribute("ID"), lobjTeam.GetAttribute("Description"), lobjTeam.GetAttribute("Hospital"), lobjTeam.GetAttribute("Department"), lintID, SkateLib.Utilities.StringToBool(lobjTeam.GetAttribute("FaxCertEquipped")), lobjTeam.GetAttribute("ID") = lobjUser.HomeTeam)
            Next
            For Each lobjCode As XmlElement In lobjData.SelectNodes("DestCode")
                lobjServer.DestinationCodes.Add(CInt(lobjCode.GetAttribute("ID")), lobjCode.GetAttribute("Desc"))
            Next
            For Each lobjPayer As XmlElement In lobjData.SelectNodes("Payer")
                lobjServer.PayerList.Add(lobjPayer.GetAttribute("Name"))
            Next
            For Each lobjField As XmlElement In lobjData.SelectNodes("StandardField")
                lobjServer.StandardFields.Add(CType(CInt(lobjField.GetAttribute("ID")), SkateLib.cStandardField.StandardFieldIDs), SkateLib.Utilities.StringToBool(lobjField.GetAttribute("Required")), lobjField.GetAttribute("Description"))
            Next
            For Each lobjField As XmlElement In lobjData.SelectNodes("CustomField")
                Dim lobjCustom As SkateLib.cCustomField = lobjServer.CustomFields.Add(CInt(lobjField.GetAttribute("ID")), lobjField.GetAttribute("Type"), lobjField.GetAttribute("Name"), lobjField.GetAttribute("Default"), SkateLib.Utilities.StringToBool(lobjField.GetAttribute("Required")), "")
                For Each lobjValue As XmlElement In lobjField.SelectNodes("Value")
                    lobjCustom.CustomFieldValues.Add(lobjValue.InnerText)
                Next
            Next
            For Each lobjNotify As XmlElement In lobjData.SelectNodes("Notify")
                Dim lobjRecip As SkateLib.cNotifyRecip = lobjServer.NotificationList.Add(lobjNotify.GetAttribute("ID"), lobjNotify.GetAttribute("Name"), lobjNotify.GetAttribute("Type"))
                For Each lobjMember As XmlElement In lobjNotify.SelectNodes("Member")
                    lobjRecip.SecGroup.Add(lobjMember.GetAttribute("ID"), lobjMember.GetAttribute("Name"), lobjMember.GetAttribute("Type"))
                Next
            Next
            For Each lobjFax As XmlElement In lobjData.SelectNodes("FaxRecipient")
                lobjServer.FaxRecipients.Add(CInt(lobjFax.GetAttribute("DialID")), lobjFax.GetAttribute("Group"), lobjFax.GetAttribute("Phone"), lobjFax.GetAttribute("Name"))
            Next
            For Each lobjFax As XmlElement In lobjData.SelectNodes("FaxFavorite")
                lobjServer.FaxFavorites.Add(CInt(lobjFax.GetAttribute("DialID")), lobjFax.GetAttribute("Group"), lobjFax.GetAttribute("Phone"), lobjFax.GetAttribute("Name"))
            Next
            For Each lobjNumber As XmlElement In lobjData.SelectNodes("BlackList")
                lobjServer.BlackList.Add(lobjNumber.GetAttribute("Number"))
            Next
            For Each lobjNote As XmlElement In lobjNotes.SelectNodes("/Notes/Note[@ServerID='" & lintID & "' and @UserID='" & lobjUser.RHAID & "']")
                lobjServer.CoversheetNotes.Add(New Guid(lobjNote.GetAttribute("NoteID")), CInt(lobjNote.GetAttribute("NoteTypeID")), lobjNote.GetAttribute("UserID"), lobjNote.GetAttribute("Subject"), lobjNote.GetAttribute("Body"))
            Next
        Next
        Return lobjUser.GetXMLOutput()
    End Function
#End Region

#Region "Track numbers"
    ''' <summary>
    ''' Hands out the next block of track numbers from the counter file and moves the counter on.
    ''' </summary>
    Public Function NextTNBlock() As String
        SyncLock mobjLock
            Dim lstrFile As String = DataPath("tncounter.txt")
            Dim lintNext As Integer = CInt(File.ReadAllText(lstrFile).Trim)
            Dim lobjNumbers As New List(Of String)
            For i As Integer = 0 To TN_BLOCK_SIZE - 1
                lobjNumbers.Add((lintNext + i).ToString)
            Next
            File.WriteAllText(lstrFile, (lintNext + TN_BLOCK_SIZE).ToString)
            Return String.Join(",", lobjNumbers.ToArray())
        End SyncLock
    End Function
#End Region

#Region "Patients"
    Public Function SearchPatients(ByVal pCriteria As SkateLib.Patient) As SkateLib.Patients
        Dim lobjAll As New SkateLib.Patients
        Dim lobjFound As New SkateLib.Patients
        lobjAll.LoadXML(File.ReadAllText(DataPath("patients.xml")))
        For i As Integer = 0 To lobjAll.Count - 1
            Dim p As SkateLib.Patient = lobjAll.Item(i)
            If pCriteria.ServerID <> 0 AndAlso p.ServerID <> pCriteria.ServerID Then Continue For
            If Not Matches(p.LastName, pCriteria.LastName) OrElse Not Matches(p.FirstName, pCriteria.FirstName) Then Continue For
            If Not Matches(p.AccountNumber, pCriteria.AccountNumber) OrElse Not Matches(p.MRN, pCriteria.MRN) Then Continue For
            If Not Matches(p.InsuranceID, pCriteria.InsuranceID) OrElse Not Matches(p.Payer, pCriteria.Payer) Then Continue For
            If SkateLib.Utilities.ValidDate(pCriteria.DOB) AndAlso p.DOB.Date <> pCriteria.DOB.Date Then Continue For
            lobjFound.Add(p)
        Next
        Return lobjFound
    End Function

    ''' <summary>
    ''' An empty criterion matches anything; otherwise the value must start with it (any case).
    ''' </summary>
    Private Function Matches(ByVal pValue As String, ByVal pCriterion As String) As Boolean
        If String.IsNullOrEmpty(pCriterion) OrElse pCriterion.Trim.Length = 0 Then Return True
        Return (pValue & "").StartsWith(pCriterion.Trim, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

#Region "Cover-sheet notes"
    ''' <summary>
    ''' NEW adds the note, UPDATE replaces the subject and body of the note with its ID, DELETE removes
    ''' it. False when the operation is unknown or the note to change is not there.
    ''' </summary>
    Public Function UpdateNote(ByVal pNote As SkateLib.cNote, ByVal pOp As String, ByVal pServerID As Integer) As Boolean
        SyncLock mobjLock
            Dim lobjDoc As XmlDocument = LoadDoc("notes.xml")
            Dim lobjNote As XmlElement = CType(lobjDoc.SelectSingleNode("/Notes/Note[@ServerID='" & pServerID & "' and @NoteID='" & pNote.NoteID.ToString & "']"), XmlElement)
            Select Case (pOp & "").ToUpper()
                Case "NEW"
                    If lobjNote IsNot Nothing Then Return False
                    lobjNote = lobjDoc.CreateElement("Note")
                    lobjNote.SetAttribute("ServerID", pServerID.ToString)
                    lobjNote.SetAttribute("NoteID", pNote.NoteID.ToString)
                    lobjDoc.DocumentElement.AppendChild(lobjNote)
                Case "UPDATE"
                    If lobjNote Is Nothing Then Return False
                Case "DELETE"
                    If lobjNote Is Nothing Then Return False
                    lobjDoc.DocumentElement.RemoveChild(lobjNote)
                    lobjNote = Nothing
                Case Else
                    Return False
            End Select
            If lobjNote IsNot Nothing Then
                lobjNote.SetAttribute("NoteTypeID", pNote.NoteTypeID.ToString)
                lobjNote.SetAttribute("UserID", pNote.UserID)
                lobjNote.SetAttribute("Subject", pNote.Subject)
                lobjNote.SetAttribute("Body", pNote.Body)
            End If
            lobjDoc.Save(DataPath("notes.xml"))
            Return True
        End SyncLock
    End Function
#End Region

#Region "Update payload"
    ''' <summary>
    ''' The files of the update folder as an update file list: size, file version and time stamp
    ''' taken from each file.
    ''' </summary>
    Public Function UpdateFileList() As SkateLib.SKFileList
        Dim lobjList As New SkateLib.SKFileList
        Dim lstrDir As String = DataPath("update")
        If Not Directory.Exists(lstrDir) Then Return lobjList
        Dim lstrFiles() As String = Directory.GetFiles(lstrDir)
        Array.Sort(lstrFiles, StringComparer.Ordinal)
        For Each lstrFile As String In lstrFiles
            Dim lobjVer As FileVersionInfo = FileVersionInfo.GetVersionInfo(lstrFile)
            Dim lobjFile As SkateLib.SKFileInfo = lobjList.Add()
            lobjFile.FileName = Path.GetFileName(lstrFile)
            lobjFile.FileSize = CInt(New FileInfo(lstrFile).Length)
            lobjFile.VersionMajor = lobjVer.FileMajorPart
            lobjFile.VersionMinor = lobjVer.FileMinorPart
            lobjFile.VersionRevision = lobjVer.FileBuildPart
            lobjFile.VersionBuild = lobjVer.FilePrivatePart
            lobjFile.TimeStamp = File.GetLastWriteTime(lstrFile)
            lobjFile.Required = True
        Next
        Return lobjList
    End Function
#End Region

End Module
