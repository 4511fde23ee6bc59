' Loads one user's details and the servers that user may use from SQL Server stored procedures,
' then packs them into an XML user package for a client. The constructor takes a connection and
' logger and builds the server list that Load fills and GetXMLOutput reads, so Load must run
' before GetXMLOutput for the package to hold more than defaults. Load reads the user row and
' default server first, then any further servers, then has each server fetch its fax-cert status,
' destination codes and team list. GetXMLOutput walks the same list and nests each server's codes
' and teams under it.
Option Strict Off
Option Explicit On

Imports System.Xml

Public Class cUserHDT

    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
    Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"
    Private PATH_LOGINNAME As String = "/Payload/User/LoginName"
    Private PATH_RHAID As String = "/Payload/User/RHAID"
    Private PATH_RHANAME As String = "/Payload/User/RHAName"
    Private PATH_WSURL As String = "/Payload/User/WSURL"
    Private PATH_WSTIMEOUT As String = "/Payload/User/WSTimeout"
    Private PATH_ALLOWFAILOVER As String = "/Payload/User/AllowFailover"
    Private PATH_PASSPHRASE As String = "/Payload/User/PassPhrase"
    Private PATH_ACTIVE As String = "/Payload/User/Active"
    Private PATH_SERVER As String = "/Payload/User/ServerList/Server"
    Private PATH_DESTCODE As String = "/DestCodes/DestCode"
    Private PATH_IMAGESUBMISSIONFLAG As String = "/Payload/User/ImageSubmissionFlag"

    Private PATH_TEAM As String = "/TeamList/Team"
   
    'Output Elements
    Private ELEMENT_PAYLOAD As String = "Payload"
    ''' <summary>
    ''' Element names for the XML that GetXMLOutput writes; renaming one changes the document the
    ''' client receives.
    ''' </summary>
    Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"
    Private ELEMENT_PAYLOADTYPE As String = "PayloadType"
    Private ELEMENT_SOURCEVERSION As String = "SourceVersion"
    Private ELEMENT_PAYLOADDATE As String = "PayloadDate"
    Private ELEMENT_USER As String = "User"
    Private ELEMENT_LOGINNAME As String = "LoginName"
    Private ELEMENT_RHAID As String = "RHAID"
    Private ELEMENT_RHANAME As String = "RHAName"
    Private ELEMENT_WSURL As String = "WSURL"
    Private ELEMENT_WSTIMEOUT As String = "WSTimeout"
    Private ELEMENT_ALLOWFAILOVER As String = "AllowFailover"
    Private ELEMENT_PASSPHRASE As String = "PassPhrase"
    Private ELEMENT_ACTIVE As String = "Active"
    Private ELEMENT_SERVERLIST As String = "ServerList"
    Private ELEMENT_SERVER As String = "Server"
    Private ELEMENT_SERVERID As String = "ServerID"
    Private ELEMENT_SERVERNAME As String = "ServerName"
    Private ELEMENT_MACHINENAME As String = "MachineName"
    Private ELEMENT_UPLOADDIR As String = "UploadDir"
    Private ELEMENT_ISDEFAULT As String = "IsDefault"
    Private ELEMENT_FAXCERTEQUIPPED As String = "FaxCertEquipped"
    Private ELEMENT_DESTCODES As String = "DestCodes"
    Private ELEMENT_DESTCODE As String = "DestCode"
    Private ELEMENT_DESTCODEID As String = "CodeID"
    Private ELEMENT_DESTCODEDESC As String = "CodeDesc"

    ''' <summary>
    ''' Team element names, written once per team inside each server's TeamList.
    ''' </summary>
    Private ELEMENT_TEAMLIST As String = "TeamList"
    Private ELEMENT_TEAM As String = "Team"
    Private ELEMENT_TEAMID As String = "TeamID"
    Private ELEMENT_TEAMDESCRIPTION As String = "TeamDescription"
    Private ELEMENT_TEAMHOSPITAL As String = "TeamHospital"
    Private ELEMENT_TEAMDEPARTMENT As String = "TeamDepartment"
    Private ELEMENT_TEAMSERVERID As String = "TeamServerID"
    Private ELEMENT_TEAMFAXCERTEQUIPPED As String = "TeamFaxCertEquipped"
    Private ELEMENT_ISDEFAULTTEAM As String = "IsDefaultTeam"

    Private ELEMENT_NOTIFYLIST As String = "NotifyList"
    Private ELEMENT_NOTIFYRECIP As String = "NotifyRecip"
    Private ELEMENT_NOTIFYRECIPID As String = "NotifyRecipID"
    Private ELEMENT_NOTIFYRECIPNAME As String = "NotifyRecipName"
    Private ELEMENT_NOTIFYRECIPTYPE As String = "NotifyRecipType"

    Private ELEMENT_PAYERLIST As String = "PayerList"
    Private ELEMENT_PAYER As String = "Payer"
    Private ELEMENT_PAYERNAME As String = "PayerName"

    Private ELEMENT_CUSTOMFIELDS As String = "CustomFields"
    Private ELEMENT_CUSTOMFIELD As String = "CustomField"
    Private ELEMENT_FIELDID As String = "FieldID"
    Private ELEMENT_FIELDTYPE As String = "FieldType"
    Private ELEMENT_FIELDNAME As String = "FieldName"
    Private ELEMENT_DEFAULTVALUE As String = "DefaultValue"
    Private ELEMENT_REQUIRED As String = "Required"
    Private ELEMENT_ACTUALVALUE As String = "ActualValue"

    Private ELEMENT_FIELDVALUEITEMS As String = "FieldValueItems"
    Private ELEMENT_FIELDVALUEITEM As String = "FieldValueItem"
    Private ELEMENT_FIELDVALUE As String = "FieldValue"

    Private ELEMENT_IMAGESUBMISSIONFLAG As String = "ImageSubmissionFlag"


    ''' <summary>
    ''' Receives every exception that Load catches, so failures there are logged rather than raised.
    ''' </summary>
    Private mobjLog As Logger

    ''' <summary>
    ''' Per-user values that Load and the property setters fill and GetXMLOutput writes out; the
    ''' strings start empty, so before Load runs the XML carries empty elements for them.
    ''' </summary>
    Private mstrRHAID As String = ""
    Private mstrRHAName As String = ""
    Private mstrWSURL As String = ""
    ''' <summary>
    ''' Load does not set this, so it stays 10000 unless a caller sets WSTimeout; it is written as
    ''' plain digits, e.g. "10000".
    ''' </summary>
    Private mintWSTimeout As Integer = 10000
    ''' <summary>
    ''' Load does not touch this either; it stays True until a caller sets AllowFailover.
    ''' </summary>
    Private mflgAllowFailover As Boolean = True
    Private mstrHomeTeam As String = ""
    Private mstrPassPhrase As String = ""
    ''' <summary>
    ''' Load sets this True only when the user row is found; an empty or failed lookup leaves the
    ''' earlier value, False on a new instance.
    ''' </summary>
    Private mflgActive As Boolean = False

    ''' <summary>
    ''' Built once in the constructor and shared by Load and GetXMLOutput; Load appends to it and
    ''' never clears it, so a second Load on the same instance adds servers after those already
    ''' held.
    ''' </summary>
    Private mobjServerList As cServerListHDT
    Private mobjDBConn As SqlClient.SqlConnection
    ''' <summary>
    ''' Only forwarded to the server list; this class does not read it itself.
    ''' </summary>
    Private mflgRunAsLocal As Boolean = False
    ''' <summary>
    ''' Load does not set this; GetXMLOutput writes it as "True" or "False".
    ''' </summary>
    Private mflgImageSubmissionFlag As Boolean = False

    ''' <summary>
    ''' The server list is created here with the same connection and logger, so this object and its
    ''' list issue commands on one connection, which must be open by the time Load runs.
    ''' </summary>
    Public Sub New(ByRef pConn As SqlClient.SqlConnection, ByRef pLog As Logger, ByVal pRunAsLocal As Boolean)
        mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
        mobjLog = pLog
        mobjServerList = New cServerListHDT(mobjDBConn, mflgRunAsLocal, pLog)
    End Sub

    Public Property ImageSubmissionFlag() As Boolean
        Get
            ImageSubmissionFlag = mflgImageSubmissionFlag
        End Get
        Set(ByVal Value As Boolean)
            mflgImageSubmissionFlag = Value
        End Set
    End Property

    Public Property RHAID() As String
        Get
            RHAID = mstrRHAID
        End Get
        Set(ByVal Value As String)
            mstrRHAID = Value
        End Set
    End Property

    Public Property RHAName() As String
        Get
            RHAName = mstrRHAName
        End Get
        Set(ByVal Value As String)
            mstrRHAName = Value
        End Set
    End Property

    Public Property WSURL() As String
        Get
            WSURL = mstrWSURL
        End Get
        Set(ByVal Value As String)
            mstrWSURL = Value
        End Set
    End Property

    Public Property WSTimeout() As Integer
        Get
            WSTimeout = mintWSTimeout
        End Get
        Set(ByVal Value As Integer)
            mintWSTimeout = Value
        End Set
    End Property

    Public Property AllowFailover() As Boolean
        Get
            AllowFailover = mflgAllowFailover
        End Get
        Set(ByVal Value As Boolean)
            mflgAllowFailover = Value
        End Set
    End Property

    Public Property HomeTeam() As String
        Get
            HomeTeam = mstrHomeTeam
        End Get
        Set(ByVal Value As String)
            mstrHomeTeam = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as given; GetXMLOutput passes it through basPrivate.Encrypt before writing, so this
    ''' class never writes it out unchanged.
    ''' </summary>
    Public Property PassPhrase() As String
        Get
            PassPhrase = mstrPassPhrase
        End Get
        Set(ByVal Value As String)
            mstrPassPhrase = Value
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Active = mflgActive
        End Get
        Set(ByVal Value As Boolean)
            mflgActive = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this replaces the list that Load fills and GetXMLOutput reads; the old list is
    ''' dropped, not merged.
    ''' </summary>
    Public Property ServerList() As cServerListHDT
        Get
            ServerList = mobjServerList
        End Get
        Set(ByVal Value As cServerListHDT)
            mobjServerList = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the user row is found and every query that ran succeeded. It returns False
    ''' when no row comes back or when either query throws; those exceptions are logged, not raised.
    ''' Exceptions from the per-server loop at the end are not caught and reach the caller.
    ''' </summary>
    Public Function Load(ByVal pRHAID As String) As Boolean
        Dim mflgReturnCode As Boolean = False
        Dim mstrSQL As String = ""
        Dim mobjParam As SqlClient.SqlParameter
        Dim mobjCommand As SqlClient.SqlCommand
        Dim mobjDataReader As SqlClient.SqlDataReader = Nothing
        Dim mstrTempString As String = ""
        Dim mintDefaultServerID As Integer = 0
        Dim mintServerID As Integer = 0
        Dim mstrMachineName As String = ""
        Dim mstrServerName As String = ""
        Dim mobjServer As cServerHDT
        Dim intIndex1 As Integer = 0

        ' RHAID takes the new value before any query runs, so it keeps it even when the lookup
        ' fails.
        mstrRHAID = pRHAID

        Try

            ' Only the first row of this procedure is read: the user's name, home team and default
            ' server; any further rows are ignored.
            mstrSQL = "SK_ServerInfoForUser"
            mobjCommand = New SqlClient.SqlCommand(mstrSQL, mobjDBConn)
            mobjCommand.CommandType = CommandType.StoredProcedure
            mobjParam = mobjCommand.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 10)
            mobjParam.Value = pRHAID
            mobjDataReader = mobjCommand.ExecuteReader

            If mobjDataReader.Read Then
                ' The name is first and last name joined by a space, e.g. "Ann" and "Lee" give
                ' "Ann Lee"; appending "" makes each field text.
                mstrRHAName = mobjDataReader("FirstName") & " " & mobjDataReader("LastName") & ""
                mstrHomeTeam = mobjDataReader("HomeTeam") & ""
                mflgActive = True

                mstrServerName = mobjDataReader("ServerName") & ""
                mstrMachineName = mobjDataReader("MachineName") & ""
                ' With Option Strict Off this converts implicitly to Integer, so a null or
                ' non-numeric ServerID throws and the Catch turns the result into False.
                mintDefaultServerID = mobjDataReader("ServerID")
                ' The first server is added with IsDefault True, and its ID is kept for the second
                ' query.
                mobjServer = mobjServerList.Add(mintDefaultServerID, mstrServerName, mstrMachineName, True)
                mflgReturnCode = True
            End If
        Catch ex As Exception
            mflgReturnCode = False
            mobjLog.WriteEntry(ex, Nothing)
        End Try

        Utilities.CloseDataReader(mobjDataReader)

        ' Further servers are fetched only for a found user whose home team is not the fixed value
        ' "1234567"; for that team the user keeps just the default server.
        If mflgReturnCode = True And mstrHomeTeam <> "1234567" Then

            Try

                ' Each row here becomes a non-default server appended after the default one; the
                ' default server's ID is sent along with the user ID.
                mstrSQL = "SK_ServerListForUser"
                mobjCommand = New SqlClient.SqlCommand(mstrSQL, mobjDBConn)
                mobjCommand.CommandType = CommandType.StoredProcedure
                mobjParam = mobjCommand.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 10)
                mobjParam.Value = pRHAID
                mobjParam = mobjCommand.Parameters.Add("@DefaultServerID", SqlDbType.Int)
                mobjParam.Value = mintDefaultServerID
                mobjDataReader = mobjCommand.ExecuteReader

                Do While mobjDataReader.Read
                    mstrServerName = mobjDataReader("ServerName") & ""
                    mstrMachineName = mobjDataReader("MachineName") & ""
                    mintServerID = mobjDataReader("ServerID")
                    mobjServer = mobjServerList.Add(mintServerID, mstrServerName, mstrMachineName, False)
                Loop
            Catch ex As Exception
                ' A failure here makes the result False, but servers already added stay in the
                ' list and still get their details loaded below.
                mflgReturnCode = False
                mobjLog.WriteEntry(ex, Nothing)
            End Try
            Utilities.CloseDataReader(mobjDataReader)
        End If

        ' This runs whatever the return code, over every server in the list, including any left
        ' from an earlier Load, so even after a failed query each listed server loads its details.
        If mobjServerList.Count > 0 Then
            For intIndex1 = 0 To mobjServerList.Count - 1
                mobjServer = mobjServerList.Item(intIndex1)
                'Determine if fax cert has real-time code installed on a per
                'server basis.
                mobjServer.ResolveFaxCertStatus(mobjDBConn)
                ' The fax-cert status is resolved just before this test; only servers reporting
                ' FaxCertEquipped load destination codes, and the rest skip that query.
                If mobjServer.FaxCertEquipped Then
                    mobjServer.LoadDestinationCodes(mobjDBConn)
                End If
                ' Team lists load for every server, whether or not it is fax-cert equipped, with
                ' the user's ID passed in.
                mobjServer.LoadTeamList(mobjDBConn, mstrRHAID)
            Next
        End If

        Return mflgReturnCode
    End Function

    ''' <summary>
    ''' Builds the user package as a UTF-8 XML string from the current properties and server list.
    ''' It queries no database, so it reflects whatever Load and the setters left. Each element is
    ''' followed by a CRLF whitespace node, which puts one element per line.
    ''' </summary>
    Public Function GetXMLOutput() As String

        Dim intHDTIndex As Integer = 0
        Dim intIndex1 As Integer = 0
        Dim intTeamIndex As Integer = 0
        Dim mobjXMLWriter As XmlTextWriter
        Dim mobjStream As New IO.MemoryStream
        Dim mobjHDT As cServerHDT
        Dim mobjDestCode As cDestCode
        Dim mstrHDTXML As String = ""
        Dim mobjTeam As cTeam
        Dim mobjNotifyRecip As cNotifyRecip
        Dim mobjCustomField As cCustomField
        ' A UTF8Encoding made without arguments emits no byte-order mark, so the returned string
        ' starts directly with the XML declaration, which WriteStartDocument(True) marks
        ' standalone.
        mobjXMLWriter = New XmlTextWriter(mobjStream, New System.Text.UTF8Encoding)
        mobjXMLWriter.WriteStartDocument(True)
        mobjXMLWriter.WriteWhitespace(vbCrLf)

        'Section For Packing up User information to be sent to client
        mobjXMLWriter.WriteStartElement(ELEMENT_PAYLOAD)
        mobjXMLWriter.WriteWhitespace(vbCrLf)

            mobjXMLWriter.WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateServer")
            mobjXMLWriter.WriteWhitespace(vbCrLf)
            mobjXMLWriter.WriteElementString(ELEMENT_PAYLOADTYPE, "UserPackage")
            mobjXMLWriter.WriteWhitespace(vbCrLf)
            ' The version comes from the running application, and the date uses Now.ToString with
            ' the current culture, so its format depends on the machine's settings.
            mobjXMLWriter.WriteElementString(ELEMENT_SOURCEVERSION, System.Windows.Forms.Application.ProductVersion.ToString)
            mobjXMLWriter.WriteWhitespace(vbCrLf)
            mobjXMLWriter.WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
            mobjXMLWriter.WriteWhitespace(vbCrLf)

            mobjXMLWriter.WriteStartElement(ELEMENT_USER)
            mobjXMLWriter.WriteWhitespace(vbCrLf)
            ' LoginName is always written empty.
            mobjXMLWriter.WriteElementString(ELEMENT_LOGINNAME, "")
                mobjXMLWriter.WriteWhitespace(vbCrLf)
                mobjXMLWriter.WriteElementString(ELEMENT_RHAID, RHAID)
                mobjXMLWriter.WriteWhitespace(vbCrLf)
                mobjXMLWriter.WriteElementString(ELEMENT_RHANAME, RHAName)
                mobjXMLWriter.WriteWhitespace(vbCrLf)
                mobjXMLWriter.WriteElementString(ELEMENT_WSURL, WSURL)
                mobjXMLWriter.WriteWhitespace(vbCrLf)
                mobjXMLWriter.WriteElementString(ELEMENT_WSTIMEOUT, WSTimeout.ToString)
                mobjXMLWriter.WriteWhitespace(vbCrLf)
                'Not sure if needed by client, but send anyway
                mobjXMLWriter.WriteElementString(ELEMENT_ALLOWFAILOVER, AllowFailover.ToString)
                mobjXMLWriter.WriteWhitespace(vbCrLf)

                ' The passphrase is encrypted only here, on output; the property keeps the value
                ' as set.
                mobjXMLWriter.WriteElementString(ELEMENT_PASSPHRASE, basPrivate.Encrypt(PassPhrase))
                mobjXMLWriter.WriteWhitespace(vbCrLf)
                ' Boolean values become "True" or "False" through ToString.
                mobjXMLWriter.WriteElementString(ELEMENT_ACTIVE, Active.ToString)
                mobjXMLWriter.WriteWhitespace(vbCrLf)
                mobjXMLWriter.WriteElementString(ELEMENT_IMAGESUBMISSIONFLAG, ImageSubmissionFlag.ToString)
                mobjXMLWriter.WriteWhitespace(vbCrLf)

                'Section For Packing up user server list information to be sent to the client
                mobjXMLWriter.WriteStartElement(ELEMENT_SERVERLIST)
                mobjXMLWriter.WriteWhitespace(vbCrLf)
                ' With no servers, ServerList is written as an empty element.
                If mobjServerList.Count > 0 Then
                    For intHDTIndex = 0 To mobjServerList.Count - 1
                        mobjHDT = mobjServerList.Item(intHDTIndex)
                        mobjXMLWriter.WriteStartElement(ELEMENT_SERVER)
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        mobjXMLWriter.WriteElementString(ELEMENT_SERVERNAME, mobjHDT.ServerName)
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        mobjXMLWriter.WriteElementString(ELEMENT_SERVERID, mobjHDT.ServerID.ToString)
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        mobjXMLWriter.WriteElementString(ELEMENT_MACHINENAME, mobjHDT.MachineName)
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        mobjXMLWriter.WriteElementString(ELEMENT_UPLOADDIR, mobjHDT.UploadDir)
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        mobjXMLWriter.WriteElementString(ELEMENT_ISDEFAULT, mobjHDT.IsDefault.ToString)
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        mobjXMLWriter.WriteElementString(ELEMENT_FAXCERTEQUIPPED, mobjHDT.FaxCertEquipped.ToString)
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        ' DestCodes is written for every server, even one with no codes, so the
                        ' client always finds the element under each Server.
                        mobjXMLWriter.WriteStartElement(ELEMENT_DESTCODES)
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        If mobjHDT.DestinationCodes.Count > 0 Then
                            For intIndex1 = 0 To mobjHDT.DestinationCodes.Count - 1
                                mobjDestCode = mobjHDT.DestinationCodes.Item(intIndex1)
                                mobjXMLWriter.WriteStartElement(ELEMENT_DESTCODE)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteElementString(ELEMENT_DESTCODEID, mobjDestCode.DestinationCode.ToString)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteElementString(ELEMENT_DESTCODEDESC, mobjDestCode.Description)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteEndElement()
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                            Next
                        End If
                        mobjXMLWriter.WriteEndElement()
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        ' TeamList is likewise written for every server, empty when the server
                        ' holds no teams.
                        mobjXMLWriter.WriteStartElement(ELEMENT_TEAMLIST)
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        If mobjHDT.TeamList.Count > 0 Then
                            For intIndex1 = 0 To mobjHDT.TeamList.Count - 1
                                mobjTeam = mobjHDT.TeamList.Item(intIndex1)
                                mobjXMLWriter.WriteStartElement(ELEMENT_TEAM)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteElementString(ELEMENT_TEAMID, mobjTeam.TeamID)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteElementString(ELEMENT_TEAMDESCRIPTION, mobjTeam.Description)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteElementString(ELEMENT_TEAMHOSPITAL, mobjTeam.Hospital)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteElementString(ELEMENT_TEAMDEPARTMENT, mobjTeam.Department)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteElementString(ELEMENT_TEAMSERVERID, mobjTeam.ServerID.ToString)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteElementString(ELEMENT_TEAMFAXCERTEQUIPPED, mobjTeam.FaxCertEquipped.ToString)
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                                mobjXMLWriter.WriteElementString(ELEMENT_ISDEFAULTTEAM, mobjTeam.IsDefault.ToString)
                                mobjXMLWriter.WriteEndElement()
                                mobjXMLWriter.WriteWhitespace(vbCrLf)
                            Next
                        End If
                        ' This closes TeamList, the next call closes Server, and the three after it
                        ' close ServerList, User and Payload. They must stay in this order to
                        ' match the start elements.
                        mobjXMLWriter.WriteEndElement()
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                        mobjXMLWriter.WriteEndElement()
                        mobjXMLWriter.WriteWhitespace(vbCrLf)
                    Next
                End If
                mobjXMLWriter.WriteEndElement()
                mobjXMLWriter.WriteWhitespace(vbCrLf)

            mobjXMLWriter.WriteEndElement()
            mobjXMLWriter.WriteWhitespace(vbCrLf)

        mobjXMLWriter.WriteEndElement()
        mobjXMLWriter.WriteWhitespace(vbCrLf)

        mobjXMLWriter.WriteEndDocument()

        ' Flush pushes buffered output into the stream; without it Length and the bytes read below
        ' could miss the end of the document.
        mobjXMLWriter.Flush()
        Dim mbytKeyArray() As Byte
        ' The upper bound is Length - 1, so the array holds exactly Length bytes, e.g. a 512-byte
        ' stream gives indexes 0 to 511.
        ReDim mbytKeyArray(mobjStream.Length - 1)
        ' Writing left the position at the end, so the stream is rewound first; reading from the
        ' end would copy no bytes.
        mobjStream.Seek(0, IO.SeekOrigin.Begin)
        mobjStream.Read(mbytKeyArray, 0, CInt(mobjStream.Length))
        ' The bytes are decoded as UTF-8, the writer's encoding, so a name such as "José" keeps its
        ' accent.
        mstrHDTXML = System.Text.Encoding.UTF8.GetString(mbytKeyArray, 0, mbytKeyArray.Length)
        ' Closing the writer also closes the memory stream, so this must come after the bytes have
        ' been copied out.
        mobjXMLWriter.Close()

        Return mstrHDTXML
    End Function
End Class
