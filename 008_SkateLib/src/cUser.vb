' Represents one user keyed by an ID: it loads the user's name, account number and reachable
' servers through SQL Server stored procedures and serialises the user and its servers into an XML
' package. Load first reads the user's default server and then, unless the account number is
' "1234567", the remaining servers, adding each to a shared cServerList. It then asks every listed
' server to resolve its fax-cert status and, when equipped, to load its destination codes.
' GetXMLOutput only reads the properties and that list, so Load must run first for the package to
' carry server data.
Option Explicit On

Imports LandaRen.Core
Imports System
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security
Imports System.Text
Imports System.Xml

Public Class cUser
#Region "Declarations for XML"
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
    Private PATH_DESTCODE As String = "DestCodes/DestCode"
    Private PATH_IMAGESUBMISSIONFLAG As String = "/Payload/User/ImageSubmissionFlag"

    ''' <summary>
    ''' Element names written by GetXMLOutput; changing one changes the package format that readers
    ''' of this XML expect.
    ''' </summary>
    Private ELEMENT_PAYLOAD As String = "Payload"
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
    Private ELEMENT_IMAGESUBMISSIONFLAG As String = "ImageSubmissionFlag"
#End Region

    ''' <summary>
    ''' Stays Nothing when the connection-string constructor is used, and Load then skips logging
    ''' the exceptions it catches.
    ''' </summary>
    Private mobjLog As Logger
    Private mstrRHAID As String = ""                        ' pk
    Private mstrRHAName As String = ""
    Private mstrWSURL As String = ""
    Private mintWSTimeout As Integer = 10000
    Private mflgAllowFailover As Boolean = True
    Private mstrAcctNo As String = ""
    Private mstrPassPhrase As String = ""
    Private mflgActive As Boolean = False
    ''' <summary>
    ''' Shared across calls: Load adds servers to it and GetXMLOutput reads it, so it must be filled
    ''' before the XML is produced.
    ''' </summary>
    Private mobjServerList As cServerList
    Private mobjDBConn As SqlClient.SqlConnection
    Private mflgRunAsLocal As Boolean = False
    Private mflgImageSubmissionFlag As Boolean = False

    ''' <summary>
    ''' Opens a new connection at once, so a bad connection string or an unreachable server makes
    ''' the constructor throw; no logger is attached.
    ''' </summary>
    Public Sub New(connectionString As String)
        mobjDBConn = New SqlClient.SqlConnection(connectionString)
        mobjDBConn.Open()

        mobjServerList = New cServerList(mobjDBConn, True)
        mflgRunAsLocal = True
    End Sub
    ''' <summary>
    ''' Uses the caller's connection as given, neither opening nor closing it, and passes the
    ''' run-as-local flag and the logger on to the server list.
    ''' </summary>
    Public Sub New(ByRef pConn As SqlClient.SqlConnection, ByRef pLog As Logger, _
                   ByVal pRunAsLocal As Boolean)
        mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
        mobjLog = pLog
        mobjServerList = New cServerList(mobjDBConn, mflgRunAsLocal, pLog)
    End Sub

    Public Property ImageSubmissionFlag As Boolean
        Get
            Return mflgImageSubmissionFlag
        End Get
        Set(ByVal Value As Boolean)
            mflgImageSubmissionFlag = Value
        End Set
    End Property
    Public Property RHAID() As String
        Get
            Return mstrRHAID
        End Get
        Set(ByVal Value As String)
            mstrRHAID = Value
        End Set
    End Property
    Public Property RHAName() As String
        Get
            Return mstrRHAName
        End Get
        Set(ByVal Value As String)
            mstrRHAName = Value
        End Set
    End Property
    Public Property WSURL() As String
        Get
            Return mstrWSURL
        End Get
        Set(ByVal Value As String)
            mstrWSURL = Value
        End Set
    End Property
    Public Property WSTimeout() As Integer
        Get
            Return mintWSTimeout
        End Get
        Set(ByVal Value As Integer)
            mintWSTimeout = Value
        End Set
    End Property
    Public Property AllowFailover() As Boolean
        Get
            Return mflgAllowFailover
        End Get
        Set(ByVal Value As Boolean)
            mflgAllowFailover = Value
        End Set
    End Property
    Public Property AcctNo() As String
        Get
            Return mstrAcctNo
        End Get
        Set(ByVal Value As String)
            mstrAcctNo = Value
        End Set
    End Property
    Public Property PassPhrase() As String
        Get
            Return mstrPassPhrase
        End Get
        Set(ByVal Value As String)
            mstrPassPhrase = Value
        End Set
    End Property
    Public Property Active() As Boolean
        Get
            Return mflgActive
        End Get
        Set(ByVal Value As Boolean)
            mflgActive = Value
        End Set
    End Property
    Public Property ServerList() As cServerList
        Get
            Return mobjServerList
        End Get
        Set(ByVal Value As cServerList)
            mobjServerList = Value
        End Set
    End Property
    Public Function Load(ByVal pRHAID As String, ByVal connectionString As String) As Boolean
        ' Runs Load on a newly opened connection, which is closed afterwards; this object's own
        ' connection is then restored. mobjServerList keeps the connection it was built with.
        Dim objPrevConn As SqlClient.SqlConnection = mobjDBConn
        mobjDBConn = New SqlClient.SqlConnection(connectionString)
        Try
            mobjDBConn.Open()
            Return Load(pRHAID)
        Finally
            mobjDBConn.Close()
            mobjDBConn = objPrevConn
        End Try
    End Function
    ''' <summary>
    ''' Returns True only if the user row was found and the second query, when it runs, also
    ''' finished without error. Exceptions from the two queries are caught and logged; the fax-cert
    ''' loop at the end has no Try, so its failures reach the caller.
    ''' </summary>
    Public Function Load(ByVal pRHAID As String) As Boolean
        Dim flgRV As Boolean = False
        Dim strSQL As String = ""
        Dim pParam As SqlClient.SqlParameter
        Dim pCmd As SqlClient.SqlCommand
        Dim pRdr As SqlClient.SqlDataReader = Nothing
        Dim strMachineName As String = ""
        Dim intServerID As Integer = 0
        Dim intID As Integer = 0
        Dim strMachine As String = ""
        Dim strName As String = ""

        Dim pServer As cServer
        Dim idx As Integer = 0

        ' Set before querying, so RHAID holds the requested ID even when no row is found.
        mstrRHAID = pRHAID

        Try
            strSQL = "SK_ServerInfoForUser"
            pCmd = New SqlClient.SqlCommand(strSQL, mobjDBConn)
            pCmd.CommandType = CommandType.StoredProcedure
            ' The ID is sent as a typed parameter declared VarChar(10) instead of being built into
            ' SQL text.
            pParam = pCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 10)
            pParam.Value = pRHAID

            pRdr = pCmd.ExecuteReader()
            ' Only the first row is read; it supplies the name, account and default server, which
            ' is added with a last argument of True, while every server from the second query gets
            ' False.
            If pRdr.Read Then
                ' Appending "" turns a DBNull column into an empty string instead of raising; a
                ' FirstName of "A" with a null LastName gives "A ".
                mstrRHAName = pRdr("FirstName") & " " & pRdr("LastName") & ""
                mstrAcctNo = pRdr("AcctNo") & ""
                mflgActive = True
                strName = pRdr("ServerName") & ""
                strMachine = pRdr("MachineName") & ""
                ' CInt raises on a DBNull ServerID; the Catch then returns False although the
                ' name, account and Active were already set.
                intServerID = CInt(pRdr("ServerID"))
                pServer = mobjServerList.Add(intServerID, strName, strMachine, True)
                flgRV = True
            End If
        Catch ex As Exception
            flgRV = False
            If mobjLog IsNot Nothing Then mobjLog.WriteEntry(ex, Nothing)
        End Try
        ' The reader is closed whether or not the query succeeded, and this has to happen before
        ' the next command runs on the same connection.
        Utilities.CloseDataReader(pRdr)

        ' With the account number "1234567" this block is skipped and only the default server from
        ' the first query is listed.
        If flgRV And mstrAcctNo <> "1234567" Then
            Try
                strSQL = "SK_ServerListForUser"
                pCmd = New SqlClient.SqlCommand(strSQL, mobjDBConn)
                pCmd.CommandType = CommandType.StoredProcedure
                pParam = pCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 10)
                pParam.Value = pRHAID

                ' intServerID always holds the default server read above, since this block runs
                ' only after the first query succeeded.
                pParam = pCmd.Parameters.Add("@DefaultServerID", SqlDbType.Int)
                pParam.Value = intServerID

                pRdr = pCmd.ExecuteReader()
                While pRdr.Read()
                    strName = pRdr("ServerName") & ""
                    strMachine = pRdr("MachineName") & ""
                    intID = CInt(pRdr("ServerID"))
                    ' do we need to run the faxcert process?
                    pServer = mobjServerList.Add(intID, strName, strMachine, False)
                    ' note that Destination Server's FaxCertEquipped property should be determined and loaded before writing the xml
                End While
            Catch ex As Exception
                ' A failure partway through leaves the servers added so far in the list, and they
                ' still go through the fax-cert pass below.
                flgRV = False
                If mobjLog IsNot Nothing Then mobjLog.WriteEntry(ex, Nothing)
            End Try
            Utilities.CloseDataReader(pRdr)
        End If

        ' At this point, we have all the base servers.  Below routine will try to connect to the destination machines to see
        ' if faxcert is equipped

        If mobjServerList.Count > 0 Then
            For idx = 0 To mobjServerList.Count - 1
                pServer = mobjServerList.Item(idx)
                ' FaxCertEquipped is read only after ResolveFaxCertStatus sets it, and destination
                ' codes are loaded only for servers it marks as equipped.
                pServer.ResolveFaxCertStatus(mobjDBConn)
                If pServer.FaxCertEquipped Then pServer.LoadDestinationCodes(mobjDBConn)
            Next
        End If

        Return flgRV
    End Function
    ' for a user, display an xml containing all the servers that this user can connect to, including the faxcert info.
    Public Function GetXMLOutput() As String
        ' Nests Payload, User, ServerList, Server, DestCodes and DestCode, with header elements
        ' before User. The writer's default formatting adds no line breaks, so each
        ' WriteWhitespace call supplies them.
        Dim idxS As Integer = 0
        Dim idxD As Integer = 0
        Dim pMS As New MemoryStream
        Dim pXML As XmlTextWriter
        Dim pServer As cServer
        Dim pDestCode As cDestCode
        Dim strOut As String = ""
        Dim bytOut As Byte()

        ' A new UTF8Encoding() emits no byte-order mark, so the bytes read back below decode to a
        ' string without a leading BOM character.
        pXML = New XmlTextWriter(pMS, New UTF8Encoding())
        ' True writes standalone="yes" in the XML declaration.
        pXML.WriteStartDocument(True)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteStartElement(ELEMENT_PAYLOAD)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateServer")

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_PAYLOADTYPE, "UserPackage")

        pXML.WriteWhitespace(ControlChars.NewLine)
        ' Windows Forms' Application.ProductVersion reports the running application's product
        ' version, so the value depends on which executable hosts this library.
        pXML.WriteElementString(ELEMENT_SOURCEVERSION, System.Windows.Forms.Application.ProductVersion.ToString())

        pXML.WriteWhitespace(ControlChars.NewLine)
        ' Now.ToString gives local time in the current culture's date format, so the text varies
        ' with machine settings.
        pXML.WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteStartElement(ELEMENT_USER)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_LOGINNAME, "")  ' LoginName is always sent empty; the back end will assume 1234567,1234567

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_RHAID, RHAID)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_RHANAME, RHAName)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_WSURL, WSURL)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_WSTIMEOUT, WSTimeout.ToString)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_ALLOWFAILOVER, AllowFailover.ToString)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_PASSPHRASE, Encrypt(PassPhrase))

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_ACTIVE, Active.ToString)

        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteElementString(ELEMENT_IMAGESUBMISSIONFLAG, ImageSubmissionFlag.ToString)

        ' write out the ServerList
        pXML.WriteWhitespace(ControlChars.NewLine)
        pXML.WriteStartElement(ELEMENT_SERVERLIST)

        pXML.WriteWhitespace(ControlChars.NewLine)
        ' With an empty server list the ServerList element is still written, holding only
        ' whitespace.
        If mobjServerList.Count > 0 Then
            For idxS = 0 To mobjServerList.Count - 1
                pServer = mobjServerList.Item(idxS)

                pXML.WriteStartElement(ELEMENT_SERVER)
                pXML.WriteWhitespace(ControlChars.NewLine)
                    pXML.WriteElementString(ELEMENT_SERVERNAME, pServer.ServerName)
                    pXML.WriteWhitespace(ControlChars.NewLine)
                    pXML.WriteElementString(ELEMENT_SERVERID, pServer.ServerID.ToString)
                    pXML.WriteWhitespace(ControlChars.NewLine)
                    pXML.WriteElementString(ELEMENT_MACHINENAME, pServer.MachineName)
                    pXML.WriteWhitespace(ControlChars.NewLine)
                    pXML.WriteElementString(ELEMENT_UPLOADDIR, pServer.UploadDir)
                    pXML.WriteWhitespace(ControlChars.NewLine)
                    pXML.WriteElementString(ELEMENT_ISDEFAULT, pServer.IsDefault.ToString)
                    pXML.WriteWhitespace(ControlChars.NewLine)
                    pXML.WriteElementString(ELEMENT_FAXCERTEQUIPPED, pServer.FaxCertEquipped.ToString)
                pXML.WriteWhitespace(ControlChars.NewLine)

                ' write out the dest codes
                pXML.WriteStartElement(ELEMENT_DESTCODES)
                pXML.WriteWhitespace(ControlChars.NewLine)
                    ' Every Server gets a DestCodes element even when it has no codes, so readers
                    ' can rely on it being present.
                    If pServer.DestinationCodes.Count > 0 Then
                        For idxD = 0 To pServer.DestinationCodes.Count - 1
                            pDestCode = pServer.DestinationCodes.Item(idxD)
                            pXML.WriteStartElement(ELEMENT_DESTCODE)
                            pXML.WriteWhitespace(ControlChars.NewLine)
                                pXML.WriteElementString(ELEMENT_DESTCODEID, pDestCode.DestinationCode.ToString)
                                pXML.WriteWhitespace(ControlChars.NewLine)
                                pXML.WriteElementString(ELEMENT_DESTCODEDESC, pDestCode.Description)
                            pXML.WriteWhitespace(ControlChars.NewLine)
                            pXML.WriteEndElement()
                            pXML.WriteWhitespace(ControlChars.NewLine)
                        Next
                    End If
                pXML.WriteEndElement()
                pXML.WriteWhitespace(ControlChars.NewLine)

                pXML.WriteEndElement()
                pXML.WriteWhitespace(ControlChars.NewLine)
            Next
        End If

        ' end ServerList
        pXML.WriteEndElement()
        pXML.WriteWhitespace(ControlChars.NewLine)
        ' end User
        pXML.WriteEndElement()
        pXML.WriteWhitespace(ControlChars.NewLine)
        ' end document
        pXML.WriteEndDocument()
        ' Flush must come before the stream length is read, or buffered output would be missing
        ' from the bytes copied below; WriteEndDocument above has already closed the still-open
        ' Payload element.
        pXML.Flush()

        ' Sizes the buffer to the stream length: 1,200 bytes gives indices 0 to 1,199. The stream
        ' is never empty here because the declaration is always written.
        ReDim bytOut(CInt(pMS.Length - 1))
        ' Rewinds because writing left the position at the end, where Read would return nothing.
        pMS.Seek(0, SeekOrigin.Begin)
        pMS.Read(bytOut, 0, CInt(pMS.Length))
        strOut = System.Text.Encoding.UTF8.GetString(bytOut, 0, bytOut.Length)

        ' Closing the writer also closes the MemoryStream, which is why the bytes are copied out
        ' first.
        pXML.Close()
        Return strOut
    End Function


End Class
