' Stand-in for the SkateServices web service (site/skateservices/skateservices.asmx): the web methods the
' capture client and the updater call, answered from the data files of SkateStore. String arguments and
' results marked "enc" are encrypted with the capture client's key.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml

''' <summary>
''' The SOAP header every call carries; ErrCode/ErrString are set here for the client to read.
''' </summary>
<System.Xml.Serialization.XmlType([Namespace]:=SkateServices.NS), System.Xml.Serialization.XmlRoot([Namespace]:=SkateServices.NS, IsNullable:=False)>
Public Class SKInfoHeader
    Inherits SoapHeader
    Public AppGUID As String
    Public RepAppGUID As String
    Public RHAID As String
    Public ErrCode As Integer
    Public ErrString As String
End Class

<WebService([Namespace]:=SkateServices.NS), WebServiceBinding(Name:="SkateServicesSoap", [Namespace]:=SkateServices.NS)>
Public Class SkateServices
    Inherits WebService

    Public Const NS As String = "http://services.example/SkateServices"
    Private Const ERR_NOUSER As Integer = 1
    Private Const ERR_CREDENTIALS As Integer = 2
    Private Const ERR_NOSERVER As Integer = 3

    Public SKInfoHeaderValue As SKInfoHeader

    ''' <summary>
    ''' The URL this request came to, e.g. http://127.0.0.1:8092/skateservices/skateservices.asmx.
    ''' </summary>
    Private Function OwnURL() As String
        Return Context.Request.Url.GetLeftPart(UriPartial.Path)
    End Function

    Private Sub SetError(ByVal pCode As Integer, ByVal pText As String)
        If SKInfoHeaderValue Is Nothing Then SKInfoHeaderValue = New SKInfoHeader
        SKInfoHeaderValue.ErrCode = pCode
        SKInfoHeaderValue.ErrString = pText
    End Sub

    Private Function GetUser(ByVal pEncRHAID As String) As XmlElement
        SetError(0, "")
        Dim lobjUser As XmlElement = SkateStore.FindUser(SkateStore.Decrypt(pEncRHAID))
        If lobjUser Is Nothing Then SetError(ERR_NOUSER, "Unknown user.")
        Return lobjUser
    End Function

    Private Function GetUserOnServer(ByVal pEncRHAID As String, ByVal pServerID As Integer) As XmlElement
        Dim lobjUser As XmlElement = GetUser(pEncRHAID)
        If lobjUser Is Nothing Then Return Nothing
        If Not SkateStore.UserHasServer(lobjUser, pServerID) Then
            SetError(ERR_NOSERVER, "Server " & pServerID & " is not assigned to the user.")
            Return Nothing
        End If
        Return lobjUser
    End Function

    Private Function ServerKnown(ByVal pServerID As Integer) As Boolean
        SetError(0, "")
        If SkateStore.FindServer(pServerID) IsNot Nothing Then Return True
        SetError(ERR_NOSERVER, "Unknown server.")
        Return False
    End Function

    Private Function PasswordMatches(ByVal pUser As XmlElement, ByVal pEncPassword As String) As Boolean
        If pUser Is Nothing Then Return False
        If pUser.GetAttribute("Password") = SkateStore.Decrypt(pEncPassword) Then Return True
        SetError(ERR_CREDENTIALS, "Invalid credentials.")
        Return False
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function GetAssignedURL(ByVal RHAID As String) As String
        If GetUser(RHAID) Is Nothing Then Return ""
        Return SkateStore.Encrypt(OwnURL())
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function RP8GetUserFlag(ByVal RHAID As String, ByVal FlagName As String) As String
        Dim lobjUser As XmlElement = GetUser(RHAID)
        If lobjUser Is Nothing Then Return ""
        Return SkateStore.Encrypt(SkateStore.GetNamedValue(lobjUser, "Flag", SkateStore.Decrypt(FlagName)))
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function RP8ActivateUser(ByVal RHAID As String, ByVal Password As String) As String
        Dim lobjUser As XmlElement = GetUser(RHAID)
        If Not PasswordMatches(lobjUser, Password) Then Return ""
        If lobjUser.GetAttribute("Active").ToUpper() <> "Y" Then
            SetError(ERR_CREDENTIALS, "The account is not active.")
            Return ""
        End If
        Return SkateStore.Encrypt(SkateStore.BuildUserXML(lobjUser, OwnURL()))
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function RP8GetUserData(ByVal RHAID As String) As String
        Dim lobjUser As XmlElement = GetUser(RHAID)
        If lobjUser Is Nothing Then Return ""
        Return SkateStore.Encrypt(SkateStore.BuildUserXML(lobjUser, OwnURL()))
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function ValidateCredentials(ByVal RHAID As String, ByVal Password As String) As Boolean
        Return PasswordMatches(GetUser(RHAID), Password)
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function GetTNBlock(ByVal RHAID As String, ByVal ServerID As Integer) As String
        If GetUserOnServer(RHAID, ServerID) Is Nothing Then Return ""
        Return SkateStore.Encrypt(SkateStore.NextTNBlock())
    End Function

    ''' <summary>
    ''' Reads the package with SkatePackage.LoadXML and keeps it in packages/ under its track number,
    ''' one file a document as the client writes them (<TrackNo>.xml, <TrackNo>_1.xml, …), so that the
    ''' documents of one package, uploaded in parallel, never share a file.
    ''' A photo package carries no track number: it is kept as photo-<CaptureID>.xml, and its photo
    ''' becomes the visit's photo that GetPatientPhoto answers.
    ''' </summary>
    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function UploadPackage(ByVal PackageXML As String) As Boolean
        SetError(0, "")
        Dim lstrXML As String = SkateStore.Decrypt(PackageXML)
        Dim lobjPackage As New SkateLib.SkatePackage(SkateStore.Log)
        If lstrXML.Length = 0 OrElse Not lobjPackage.LoadXML(lstrXML) Then
            SetError(4, "The package could not be read.")
            Return False
        End If
        Dim lflgPhoto As Boolean = (lobjPackage.CaptureType = SkateLib.SkatePackage.skCaptureTypes.Photo)
        If lobjPackage.TrackNo <= 0 AndAlso Not lflgPhoto Then
            SetError(4, "The package could not be read.")
            Return False
        End If
        Directory.CreateDirectory(SkateStore.DataPath("packages"))
        If lflgPhoto Then
            File.WriteAllText(SkateStore.DataPath("packages", "photo-" & lobjPackage.CaptureID & ".xml"), lstrXML)
            Directory.CreateDirectory(SkateStore.DataPath("photos"))
            File.WriteAllBytes(SkateStore.DataPath("photos", lobjPackage.ServerID & "_" & lobjPackage.PhotoVisitID & "_" & lobjPackage.PhotoHL7VisitID & ".jpg"), Convert.FromBase64String(lobjPackage.ImageFileBuffer))
        Else
            Dim lstrName As String = lobjPackage.TrackNo & If(lobjPackage.DocumentOrdPosition > 0, "_" & lobjPackage.DocumentOrdPosition, "")
            File.WriteAllText(SkateStore.DataPath("packages", lstrName & ".xml"), lstrXML)
        End If
        Return True
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function SearchPatients(ByVal PatientXML As String) As String
        SetError(0, "")
        Dim lobjCriteria As New SkateLib.Patient
        If Not lobjCriteria.LoadXML(SkateStore.Decrypt(PatientXML)) Then
            SetError(4, "The search criteria could not be read.")
            Return ""
        End If
        Return SkateStore.Encrypt(SkateStore.SearchPatients(lobjCriteria).GetXMLOutput())
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function UpdateCoversheetNote(ByVal NoteXML As String, ByVal Operation As String, ByVal ServerID As Integer) As Boolean
        If Not ServerKnown(ServerID) Then Return False
        Dim lobjNote As New SkateLib.cNote
        If Not lobjNote.LoadXML(SkateStore.Decrypt(NoteXML)) Then
            SetError(4, "The note could not be read.")
            Return False
        End If
        Return SkateStore.UpdateNote(lobjNote, Operation, ServerID)
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function GetUserSetting(ByVal RHAID As String, ByVal ServerID As Integer, ByVal SettingName As String) As String
        Dim lobjUser As XmlElement = GetUserOnServer(RHAID, ServerID)
        If lobjUser Is Nothing Then Return ""
        Return SkateStore.Encrypt(SkateStore.GetNamedValue(lobjUser, "Setting", SkateStore.Decrypt(SettingName)))
    End Function

    ''' <summary>
    ''' A new token for the user on the server, recorded in helptokens.txt.
    ''' </summary>
    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function GetHelpToken(ByVal RHAID As String, ByVal ServerID As Integer) As String
        Dim lobjUser As XmlElement = GetUserOnServer(RHAID, ServerID)
        If lobjUser Is Nothing Then Return ""
        Dim lstrToken As String = Guid.NewGuid().ToString("N")
        File.AppendAllText(SkateStore.DataPath("helptokens.txt"), lstrToken & "," & lobjUser.GetAttribute("RHAID") & "," & ServerID & "," & DateTime.Now.ToString("s") & Environment.NewLine)
        Return SkateStore.Encrypt(lstrToken)
    End Function

    ''' <summary>
    ''' The photo stored for the visit: photos/{ServerID}_{VisitID}_{HL7VisitID}.jpg, or no bytes.
    ''' </summary>
    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function GetPatientPhoto(ByVal ServerID As Integer, ByVal VisitID As Integer, ByVal HL7VisitID As Integer) As Byte()
        SetError(0, "")
        Dim lstrFile As String = SkateStore.DataPath("photos", ServerID & "_" & VisitID & "_" & HL7VisitID & ".jpg")
        If Not File.Exists(lstrFile) Then
            SetError(5, "No photo for the visit.")
            Return New Byte() {}
        End If
        Return File.ReadAllBytes(lstrFile)
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function GetAppLocalVersion(ByVal ServerID As Integer) As String
        If Not ServerKnown(ServerID) Then Return ""
        Dim lobjList As SkateLib.SKFileList = SkateStore.UpdateFileList()
        Dim lobjMax As New Version(0, 0, 0, 0)
        For i As Integer = 0 To lobjList.Count - 1
            Dim f As SkateLib.SKFileInfo = lobjList.Item(i)
            Dim lobjVer As New Version(f.VersionMajor, f.VersionMinor, f.VersionRevision, f.VersionBuild)
            If lobjVer > lobjMax Then lobjMax = lobjVer
        Next
        Return lobjMax.ToString
    End Function

    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function GetAppUpdateFileList(ByVal ServerID As Integer) As String
        If Not ServerKnown(ServerID) Then Return ""
        Return SkateStore.UpdateFileList().GetXMLOutput()
    End Function

    ''' <summary>
    ''' The named file of the update folder, base64-encoded (an SKFileInfo's FileBuffer).
    ''' </summary>
    <WebMethod(), SoapHeader("SKInfoHeaderValue", Direction:=SoapHeaderDirection.InOut)>
    Public Function GetAppUpdateFile(ByVal ServerID As Integer, ByVal FileName As String) As String
        If Not ServerKnown(ServerID) Then Return ""
        Dim lstrFile As String = SkateStore.DataPath("update", Path.GetFileName(FileName & ""))
        If Not File.Exists(lstrFile) Then
            SetError(5, "No such update file.")
            Return ""
        End If
        Return Convert.ToBase64String(File.ReadAllBytes(lstrFile))
    End Function

End Class
