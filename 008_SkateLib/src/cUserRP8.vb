' Builds an in-memory profile of one user from SQL Server stored procedures and serialises it as
' an XML "UserPackage" payload. Load fills the user fields, adds the default server and any team
' servers to the shared server list, and then asks each server object to load its own fax, team,
' notification, field, payer, blacklist and note data. GetXMLOutput walks the same server list to
' write the nested XML document. Every query goes through the one SqlConnection held in
' mobjDBConn, so Load must run before GetXMLOutput for the server sections to have content.
' GetExportFlag depends on ExportProfileExists and on the home team that Load reads first.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class cUserRP8

    ''' <summary>
    ''' Slash-separated paths that mirror the payload layout GetXMLOutput writes; the Payload/User
    ''' entries match the element names declared below, and the list-item entries start from their
    ''' own container element.
    ''' </summary>
    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
    Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"
    Private PATH_LOGINNAME As String = "/Payload/User/LoginName"
    Private PATH_RHAID As String = "/Payload/User/RHAID"
    Private PATH_RHANAME As String = "/Payload/User/RHAName"
    Private PATH_WSURL As String = "/Payload/User/WSURL"
    Private PATH_PCURL As String = "/Payload/User/PCURL"
    Private PATH_TVURL As String = "/Payload/User/TVURL"
    Private PATH_WSTIMEOUT As String = "/Payload/User/WSTimeout"
    Private PATH_ALLOWFAILOVER As String = "/Payload/User/AllowFailover"
    Private PATH_SALESDEMO As String = "/Payload/User/SalesDemo"
    Private PATH_ALLOWHOMEMODE As String = "/Payload/User/AllowHomeMode"
    Private PATH_ALLOWEXPORT As String = "/Payload/User/AllowExport"
    Private PATH_PASSPHRASE As String = "/Payload/User/PassPhrase"
    Private PATH_ACTIVE As String = "/Payload/User/Active"
    Private PATH_ISMANUALFAXENTRYENABLED As String = "/Payload/User/IsManualFaxEntryEnabled"
    Private PATH_ISFAXVALIDATIONREQUIRED As String = "/Payload/User/IsFaxValidationRequired"
    Private PATH_ISPATIENTINDEXINGREQUIRED As String = "Payload/User/IsPatientIndexingRequired"
    Private PATH_ISFAXFROMCUSTOMTEXTENABLED As String = "Payload/User/IsFaxFromCustomTextEnabled"
    Private PATH_ISFAXCOVERSHEETREQUIRED As String = "Payload/User/IsFaxCoversheetRequired"
    Private PATH_FAXFROMCUSTOMTEXT As String = "Payload/User/FaxFromCustomText"
    Private PATH_SERVER As String = "/Payload/User/ServerList/Server"
    Private PATH_DESTCODE As String = "/DestCodes/DestCode"
    Private PATH_FAXRECIP As String = "/FaxRecips/FaxRecip"
    Private PATH_FAXFAVORITE As String = "/FaxFavorites/FaxFavorite"
    Private PATH_BLACKLISTNUMBER As String = "/BlackList/BlackListNumber"
    Private PATH_IMAGESUBMISSIONFLAG As String = "/Payload/User/ImageSubmissionFlag"
    Private PATH_TEAM As String = "/TeamList/Team"

    ''' <summary>
    ''' Element names used by GetXMLOutput; renaming one changes the XML that any reader of the
    ''' payload must match.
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
    Private ELEMENT_PCURL As String = "PCURL"
    Private ELEMENT_TVURL As String = "TVURL"
    Private ELEMENT_WSTIMEOUT As String = "WSTimeout"
    Private ELEMENT_ALLOWFAILOVER As String = "AllowFailover"
    Private ELEMENT_SALESDEMO As String = "SalesDemo"
    Private ELEMENT_ALLOWHOMEMODE As String = "AllowHomeMode"
    Private ELEMENT_ALLOWEXPORT As String = "AllowExport"
    Private ELEMENT_PASSPHRASE As String = "PassPhrase"
    Private ELEMENT_ACTIVE As String = "Active"
    Private ELEMENT_ISMANUALFAXENTRYENABLED As String = "IsManualFaxEntryEnabled"
    Private ELEMENT_ISFAXVALIDATIONREQUIRED As String = "IsFaxValidationRequired"
    Private ELEMENT_ISPATIENTINDEXINGREQUIRED As String = "IsPatientIndexingRequired"
    Private ELEMENT_ISFAXFROMCUSTOMTEXTENABLED As String = "IsFaxFromCustomTextEnabled"
    Private ELEMENT_ISFAXCOVERSHEETREQUIRED As String = "IsFaxCoversheetRequired"
    Private ELEMENT_FAXFROMCUSTOMTEXT As String = "FaxFromCustomText"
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
    Private ELEMENT_FAXRECIPS As String = "FaxRecips"
    Private ELEMENT_FAXRECIP As String = "FaxRecip"
    Private ELEMENT_FAXFAVORITES As String = "FaxFavorites"
    Private ELEMENT_FAXFAVORITE As String = "FaxFavorite"
    Private ELEMENT_FAXRECIPDIALID As String = "DialID"
    Private ELEMENT_FAXRECIPGROUPNAME As String = "GroupName"
    Private ELEMENT_FAXRECIPPHONENUM As String = "PhoneNum"
    Private ELEMENT_FAXRECIPNAME As String = "RecipName"
    Private ELEMENT_CSNOTES As String = "CSNotes"
    Private ELEMENT_CSNOTE As String = "CSNote"
    Private ELEMENT_CSNOTEID As String = "CSNoteID"
    Private ELEMENT_CSNOTETYPEID As String = "CSNoteTypeID"
    Private ELEMENT_CSNOTEUSERID As String = "CSNoteUserID"
    Private ELEMENT_CSNOTESUBJECT As String = "CSNoteSubject"
    Private ELEMENT_CSNOTEBODY As String = "CSNoteBody"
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
    Private ELEMENT_NOTIFYRECIPSECGROUP As String = "SecGroup"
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
    Private ELEMENT_STANDARDFIELDS As String = "StandardFields"
    Private ELEMENT_STANDARDFIELD As String = "StandardField"
    ''' <summary>
    ''' Has the same text as ELEMENT_FIELDID; the two are kept apart because one is written under
    ''' StandardField and the other under CustomField.
    ''' </summary>
    Private ELEMENT_STANDARDFIELDID As String = "FieldID"
    ''' <summary>
    ''' Same text as ELEMENT_REQUIRED, used only inside StandardField.
    ''' </summary>
    Private ELEMENT_STANDARDFIELDREQUIRED As String = "Required"
    Private ELEMENT_STANDARDFIELDDESCRIPTION As String = "Description"
    Private ELEMENT_BLACKLIST As String = "BlackList"
    Private ELEMENT_BLACKLISTNUMBER As String = "BlackListNumber"
    Private ELEMENT_NUMBER As String = "Number"
    Private ELEMENT_IMAGESUBMISSIONFLAG As String = "ImageSubmissionFlag"


    ''' <summary>
    ''' Stays Nothing when the connection-string constructor is used, which is why every catch block
    ''' tests it before writing an entry.
    ''' </summary>
    Private mobjLog As Logger

    ''' <summary>
    ''' Key passed to every per-user stored procedure; Load sets it from its argument before any
    ''' query runs.
    ''' </summary>
    Private mstrRHAID As String = ""
    Private mstrRHAName As String = ""
    Private mstrWSURL As String = ""
    Private mstrPCURL As String = ""
    Private mstrTVURL As String = ""
    ''' <summary>
    ''' Written to the payload as-is; nothing in this class changes it from 10000 unless a caller
    ''' uses the WSTimeout property.
    ''' </summary>
    Private mintWSTimeout As Integer = 10000
    Private mflgAllowFailover As Boolean = True
    Private mflgAllowExport As Boolean = False
    ''' <summary>
    ''' Filled by Load from the HomeTeam column; ExportProfileExists, the team-server branch in Load
    ''' and LoadFaxFavorites/LoadStandardFields all read it.
    ''' </summary>
    Private mstrHomeTeam As String = ""
    Private mintDefaultServerID As Integer = 0   'This is here to handle 2.2.8 clients.
    ''' <summary>
    ''' Held in plain form; GetXMLOutput passes it through basPrivate.Encrypt only when writing the
    ''' payload.
    ''' </summary>
    Private mstrPassPhrase As String = ""
    Private mflgActive As Boolean = False
    ''' <summary>
    ''' Defaults to True while the other fax flags default to False; Load never touches these, so
    ''' the payload carries these defaults unless a caller sets them.
    ''' </summary>
    Private mflgIsManualFaxEntryEnabled As Boolean = True
    Private mflgIsFaxValidationRequired As Boolean = False
    Private mflgIsPatientIndexingRequired As Boolean = False
    Private mflgIsFaxFromCustomTextEnabled As Boolean = False
    Private mstrFaxFromCustomText As String = ""
    Private mflgIsFaxCoversheetRequired As Boolean = False

    ''' <summary>
    ''' Shared list that Load fills and GetXMLOutput reads; the server entry flagged True in Add is
    ''' the user's default server.
    ''' </summary>
    Private mobjServerList As cServerListRP8
    ''' <summary>
    ''' One connection serves every query in this class and is also handed to each server object's
    ''' Load methods.
    ''' </summary>
    Private mobjDBConn As SqlConnection
    ''' <summary>
    ''' Forwarded to cServerListRP8 when the list is created; it is not read again in this class.
    ''' </summary>
    Private mflgRunAsLocal As Boolean = False
    Private mflgImageSubmissionFlag As Boolean = False
    Private mflgSalesDemo As Boolean = False
    Private mflgAllowHomeMode As Boolean = False

    ''' <summary>
    ''' Opens its own connection from the string, so the caller need not manage one; no logger is
    ''' attached, so errors in Load are swallowed without being logged.
    ''' </summary>
    Public Sub New(ByVal connectionString As String)
        mobjDBConn = New SqlConnection(connectionString)
        mobjDBConn.Open()
        mobjServerList = New cServerListRP8(mobjDBConn, True)
        Me.mflgRunAsLocal = True
    End Sub

    ''' <summary>
    ''' Uses a connection the caller already owns and is expected to have opened, and shares the
    ''' caller's logger with the server list.
    ''' </summary>
    Public Sub New(ByRef pConn As SqlConnection, ByRef pLog As Logger, ByVal pRunAsLocal As Boolean)
        Me.mflgRunAsLocal = pRunAsLocal
        Me.mobjDBConn = pConn
        Me.mobjLog = pLog
        Me.mobjServerList = New cServerListRP8(Me.mobjDBConn, Me.mflgRunAsLocal, pLog)
    End Sub

    ''' <summary>
    ''' Set by Load from the first stored procedure's ServerID column and then sent to
    ''' SK_ServerListForUser.
    ''' </summary>
    Public Property DefaultServerID() As Int32
        Get
            Return Me.mintDefaultServerID
        End Get
        Set(ByVal Value As Int32)
            Me.mintDefaultServerID = Value
        End Set
    End Property

    ''' <summary>
    ''' Paired with FaxFromCustomText; both are written side by side in the payload and neither is
    ''' filled by Load.
    ''' </summary>
    Public Property IsFaxFromCustomTextEnabled() As Boolean
        Get
            Return mflgIsFaxFromCustomTextEnabled
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgIsFaxFromCustomTextEnabled = Value
        End Set
    End Property

    Public Property FaxFromCustomText() As String
        Get
            Return mstrFaxFromCustomText
        End Get
        Set(ByVal Value As String)
            Me.mstrFaxFromCustomText = Value
        End Set
    End Property

    Public Property IsPatientIndexingRequired() As Boolean
        Get
            Return mflgIsPatientIndexingRequired
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgIsPatientIndexingRequired = Value
        End Set
    End Property

    Public Property IsManualFaxEntryEnabled() As Boolean
        Get
            Return mflgIsManualFaxEntryEnabled
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgIsManualFaxEntryEnabled = Value
        End Set
    End Property
    Public Property IsFaxValidationRequired() As Boolean
        Get
            Return mflgIsFaxValidationRequired
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgIsFaxValidationRequired = Value
        End Set
    End Property
    Public Property IsFaxCoversheetRequired() As Boolean
        Get
            Return mflgIsFaxCoversheetRequired
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgIsFaxCoversheetRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' Any value set here is overwritten when Load calls GetExportFlag.
    ''' </summary>
    Public Property AllowExport() As Boolean
        Get
            Return Me.mflgAllowExport
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgAllowExport = Value
        End Set
    End Property

    Public Property AllowHomeMode() As Boolean
        Get
            Return Me.mflgAllowHomeMode
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgAllowHomeMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Written as the SalesDemo element; only callers set it.
    ''' </summary>
    Public Property SalesDemoFlag() As Boolean
        Get
            Return mflgSalesDemo
        End Get
        Set(ByVal Value As Boolean)
            mflgSalesDemo = Value
        End Set
    End Property

    Public Property ImageSubmissionFlag() As Boolean
        Get
            Return mflgImageSubmissionFlag
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgImageSubmissionFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Load overwrites this with its pRHAID argument, and GetExportFlag reads the field rather than
    ''' its own parameter.
    ''' </summary>
    Public Property RHAID() As String
        Get
            Return mstrRHAID
        End Get
        Set(ByVal Value As String)
            Me.mstrRHAID = Value
        End Set
    End Property
    ''' <summary>
    ''' Load builds this as first name, a space and last name.
    ''' </summary>
    Public Property RHAName() As String
        Get
            Return mstrRHAName
        End Get
        Set(ByVal Value As String)
            Me.mstrRHAName = Value
        End Set
    End Property
    ''' <summary>
    ''' The three URL properties are only set by callers; when left unset they appear in the payload
    ''' as empty elements.
    ''' </summary>
    Public Property WSURL() As String
        Get
            Return mstrWSURL
        End Get
        Set(ByVal Value As String)
            Me.mstrWSURL = Value
        End Set
    End Property
    Public Property PCURL() As String
        Get
            Return mstrPCURL
        End Get
        Set(ByVal Value As String)
            Me.mstrPCURL = Value
        End Set
    End Property
    Public Property TVURL() As String
        Get
            Return mstrTVURL
        End Get
        Set(ByVal Value As String)
            Me.mstrTVURL = Value
        End Set
    End Property
    ''' <summary>
    ''' Serialised with ToString, so the payload holds the plain integer text, e.g. "10000".
    ''' </summary>
    Public Property WSTimeout() As Integer
        Get
            Return mintWSTimeout
        End Get
        Set(ByVal Value As Integer)
            Me.mintWSTimeout = Value
        End Set
    End Property
    Public Property AllowFailover() As Boolean
        Get
            Return mflgAllowFailover
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgAllowFailover = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing this after Load alters what ExportProfileExists finds, since it queries by home
    ''' team.
    ''' </summary>
    Public Property HomeTeam() As String
        Get
            Return mstrHomeTeam
        End Get
        Set(ByVal Value As String)
            Me.mstrHomeTeam = Value
        End Set
    End Property
    ''' <summary>
    ''' Set the unencrypted value here; encryption happens only inside GetXMLOutput.
    ''' </summary>
    Public Property PassPhrase() As String
        Get
            Return mstrPassPhrase
        End Get
        Set(ByVal Value As String)
            Me.mstrPassPhrase = Value
        End Set
    End Property
    ''' <summary>
    ''' Load sets this True only when the Active column reads "Y" in any letter case.
    ''' </summary>
    Public Property Active() As Boolean
        Get
            Return mflgActive
        End Get
        Set(ByVal Value As Boolean)
            Me.mflgActive = Value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the list after Load makes GetXMLOutput serialise the new list instead of the
    ''' loaded one.
    ''' </summary>
    Public Property ServerList() As cServerListRP8
        Get
            Return Me.mobjServerList
        End Get
        Set(ByVal Value As cServerListRP8)
            Me.mobjServerList = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens a fresh connection from the string and stores it in mobjDBConn, so this query and all
    ''' later ones in the instance use it, then runs the main Load.
    ''' </summary>
    Public Function Load(ByVal pRHAID As String, ByVal connectionString As String) As Boolean
        mobjDBConn = New SqlConnection(connectionString)
        mobjDBConn.Open()
        Return Load(pRHAID)
    End Function

    ''' <summary>
    ''' Returns True only when the user row was found and neither query block threw. The server
    ''' detail pass at the end runs even when rtnVal is False, over whatever servers were already
    ''' added.
    ''' </summary>
    Public Function Load(ByVal pRHAID As String) As Boolean
        Dim rtnVal As Boolean = False
        Dim strSP As String = ""
        Dim prmParameter As SqlParameter
        Dim cmdCommand As SqlCommand
        Dim rstData As SqlDataReader = Nothing
        Dim strActive As String = ""
        Dim intServerID As Integer = 0
        Dim strMachineName As String = ""
        Dim strServerName As String = ""
        Dim objServer As cServerRP8
        Dim intUserLoop As Integer = 0

        ' Stored before the queries so GetExportFlag and the server detail calls below see this
        ' user's ID.
        mstrRHAID = pRHAID

        Try
            strSP = "SK_ServerInfoForUser"
            cmdCommand = New SqlCommand(strSP, mobjDBConn)
            cmdCommand.CommandType = CommandType.StoredProcedure

            prmParameter = cmdCommand.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 10)
            prmParameter.Value = pRHAID

            ' Only the first row is read; any further rows from this procedure are ignored.
            rstData = cmdCommand.ExecuteReader()
            If rstData.Read() Then
                ' Appending "" makes a DBNull column become an empty string under VB's & rules;
                ' e.g. FirstName "Ann", LastName "Lee" gives "Ann Lee", and two nulls give a
                ' single space.
                mstrRHAName = rstData.Item("FirstName") & " " & rstData.Item("LastName") & ""
                mstrHomeTeam = rstData.Item("HomeTeam") & ""
                strActive = rstData.Item("Active") & ""
                ' Case-insensitive check: "y" or "Y" gives True; any other text, including an
                ' empty or null column, gives False.
                If strActive.ToUpper() = "Y" Then
                    mflgActive = True
                Else
                    mflgActive = False
                End If
                strServerName = rstData.Item("ServerName") & ""
                strMachineName = rstData.Item("MachineName") & ""
                ' No & "" guard here, so a null ServerID throws, the catch sets rtnVal to False,
                ' and no default server is added.
                mintDefaultServerID = CType(rstData.Item("ServerID"), Integer)
                ' The True argument marks this entry as the default server; the returned object is
                ' not used further here.
                objServer = mobjServerList.Add(mintDefaultServerID, strServerName, strMachineName, True)
                rtnVal = True
            End If
        Catch excError As Exception
            rtnVal = False
            ' The error is logged only when a logger was supplied; otherwise it is dropped and
            ' only the False result signals it.
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(excError, Nothing)
        End Try
        ' The reader must be closed before the connection can run another command below.
        Utilities.CloseDataReader(rstData)

        ' Runs whether or not the user row was found; it depends on mstrHomeTeam, so it must come
        ' after the first query.
        Me.mflgAllowExport = Me.GetExportFlag(Me.mstrRHAID)

        ' Additional team servers are fetched only when the user row was found and the home team
        ' is not this exact literal; otherwise the list holds at most the default server.
        If rtnVal = True And Me.mstrHomeTeam <> "1234567" Then
            'User added to a Team
            Try
                strSP = "SK_ServerListForUser"
                cmdCommand = New SqlCommand(strSP, mobjDBConn)
                cmdCommand.CommandType = CommandType.StoredProcedure

                prmParameter = cmdCommand.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 10)
                prmParameter.Value = pRHAID

                ' The default server ID from the first query is passed along with the user ID;
                ' Load sends 0 if the first query did not set it.
                prmParameter = cmdCommand.Parameters.Add("@DefaultServerID", SqlDbType.Int)
                prmParameter.Value = mintDefaultServerID

                ' Each returned row adds a non-default server (False flag) after the default one,
                ' so the list order is default first, then rows in result order.
                rstData = cmdCommand.ExecuteReader()
                Do While rstData.Read()
                    strServerName = rstData.Item("ServerName") & ""
                    strMachineName = rstData.Item("MachineName") & ""
                    intServerID = CType(rstData.Item("ServerID"), Integer)

                    objServer = mobjServerList.Add(intServerID, strServerName, strMachineName, False)
                Loop
            Catch excError As Exception
                ' A failure here makes Load return False even though the first query succeeded;
                ' servers already added stay in the list.
                rtnVal = False
                If Not mobjLog Is Nothing Then mobjLog.WriteEntry(excError, Nothing)
            End Try
            Utilities.CloseDataReader(rstData)
        End If

        'Fetch all the rest of the info for ALL the servers this user has access to.
        If mobjServerList.Count > 0 Then
            ' Each server is loaded in full; ResolveFaxCertStatus must run first because
            ' FaxCertEquipped decides whether fax recipients and favorites are loaded.
            For intUserLoop = 0 To mobjServerList.Count - 1
                objServer = mobjServerList.Item(intUserLoop)
                objServer.ResolveFaxCertStatus(mobjDBConn)
                ' Servers that are not fax-cert equipped keep whatever FaxRecipients and
                ' FaxFavorites they already hold, and GetXMLOutput still writes those containers.
                If objServer.FaxCertEquipped Then
                    objServer.LoadFaxRecipients(mobjDBConn)
                    ' Favorites are looked up by both user ID and home team.
                    objServer.LoadFaxFavorites(mobjDBConn, Me.mstrRHAID, Me.mstrHomeTeam)
                End If
                ' These loads run for every server regardless of fax status; standard fields are
                ' keyed by home team, the others by user ID or not at all.
                objServer.LoadTeamList(Me.mobjDBConn, Me.mstrRHAID)
                objServer.LoadNotificationList(Me.mobjDBConn, Me.mstrRHAID)
                objServer.LoadCustomFields(Me.mobjDBConn, Me.mstrRHAID)
                objServer.LoadStandardFields(Me.mobjDBConn, Me.mstrHomeTeam)
                objServer.LoadPayerList(Me.mobjDBConn, Me.mstrRHAID)
                objServer.LoadBlackList(Me.mobjDBConn)
                objServer.LoadCoversheetNotes(Me.mobjDBConn, Me.mstrRHAID)
            Next intUserLoop
        End If

        ' The server list is populated even when this returns False, so callers should check the
        ' result before trusting the payload.
        Return rtnVal
    End Function

    ''' <summary>
    ''' Returns False at once when no export profile exists for the home team; otherwise it asks the
    ''' permissions procedure for a count. The query uses mstrRHAID, so Load's assignment must
    ''' precede this call.
    ''' </summary>
    Public Function GetExportFlag(ByVal pRHAID As String) As Boolean
        If Not Me.ExportProfileExists() Then
            Return False
        End If
        Dim strSP As String = ""
        Dim prmParameter As SqlParameter
        Dim cmdCommand As SqlCommand

        Dim rtnVal As Boolean = False

        Try
            ' The three-part name runs the procedure in another database through the same
            ' connection.
            strSP = "Voicert.dbo.TransferGroupPermissions_IsUserEnabled"
            cmdCommand = New SqlCommand(strSP, mobjDBConn)
            cmdCommand.CommandType = CommandType.StoredProcedure

            prmParameter = cmdCommand.Parameters.Add("@UserID", SqlDbType.VarChar, 10)
            prmParameter.Value = Me.mstrRHAID

            ' A positive result means enabled, e.g. 3 gives True and 0 gives False; no row makes
            ' ExecuteScalar return Nothing, which CInt turns into 0, and a DBNull value throws and
            ' lands in the catch.
            Dim intResults As Integer = CInt(cmdCommand.ExecuteScalar())
            rtnVal = (intResults > 0)

        Catch excError As Exception
            ' Any query failure is treated as export not allowed.
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(excError, Nothing)
            rtnVal = False
        End Try

        Return rtnVal

    End Function

    ''' <summary>
    ''' True when the transfer-profile procedure returns at least one row for the current home team;
    ''' any exception yields False and is not logged.
    ''' </summary>
    Public Function ExportProfileExists() As Boolean
        Dim rtnVal As Boolean = False

        Dim strSP As String = ""
        Try
            strSP = "Voicert.dbo.TransferProfiles_RetrieveForTeam"
            Dim cmdCommand As New SqlCommand(strSP, mobjDBConn)
            Dim prmParameter As SqlParameter
            cmdCommand.CommandType = CommandType.StoredProcedure
            ' Uses mstrHomeTeam, which is empty until Load has read the user row.
            prmParameter = cmdCommand.Parameters.Add("@Team", SqlDbType.VarChar, 10)
            prmParameter.Value = Me.mstrHomeTeam

            Dim rdrData As SqlDataReader = cmdCommand.ExecuteReader()
            ' Read() returning True for the first row is taken as proof a profile exists; row
            ' contents are not inspected.
            rtnVal = rdrData.Read()

            Utilities.CloseDataReader(rdrData)
        Catch excError As Exception
            'Eat up the exception, but assume false.
            rtnVal = False
        End Try

        Return rtnVal
    End Function

    ''' <summary>
    ''' Writes the full payload into a MemoryStream and returns it as a string. Each container
    ''' element is always written, even when its collection is empty, so readers see the same
    ''' structure for every user.
    ''' </summary>
    Public Function GetXMLOutput() As String
        Dim intServerLoop As Integer = 0
        Dim intItemLoop As Integer = 0
        Dim intSubItemLoop As Integer = 0
        Dim objDC As cDestCode
        Dim objServer As cServerRP8
        Dim objRecip As cFaxRecip
        Dim objNote As cNote
        Dim objTeam As cTeam
        Dim objNotifyRecip As cNotifyRecip
        Dim objGrpNotifyRecip As cNotifyRecip
        Dim objCustomField As cCustomField
        Dim objStandardField As cStandardField
        Dim objBlackListNumber As cBlackListNumber
        Dim bytUserStream As Byte()
        Dim mstrUserXMLOutput As String = ""
        ' The writer targets this stream; its bytes are copied out and decoded after the document
        ' is finished.
        Dim ms As New MemoryStream

        ' A UTF8Encoding built with no arguments emits no byte-order mark, so the returned string
        ' does not start with one.
        Dim xtwUser As New XmlTextWriter(ms, New UTF8Encoding)

        With xtwUser

            ' The True argument marks the XML declaration standalone="yes".
            .WriteStartDocument(True)
            ' A CRLF after each element puts one element per line; this is layout only and does
            ' not change the data.
            .WriteWhitespace(vbCrLf)

            .WriteStartElement(ELEMENT_PAYLOAD)
            .WriteWhitespace(vbCrLf)

            ' Fixed source and type strings identify what kind of payload this is.
            .WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateServer")
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_PAYLOADTYPE, "UserPackage")
            .WriteWhitespace(vbCrLf)

            ' Application.ProductVersion reports the version of the running application, not of
            ' this library.
            .WriteElementString(ELEMENT_SOURCEVERSION, Application.ProductVersion.ToString)
            .WriteWhitespace(vbCrLf)

            ' Now.ToString uses local time and the current culture's format, so the text varies
            ' with machine settings.
            .WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteStartElement(ELEMENT_USER)
            .WriteWhitespace(vbCrLf)

            ' Always written empty.
            .WriteElementString(ELEMENT_LOGINNAME, "")
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_RHAID, RHAID)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_RHANAME, RHAName)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_WSURL, WSURL)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_PCURL, PCURL)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_TVURL, TVURL)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_WSTIMEOUT, WSTimeout.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_ALLOWFAILOVER, AllowFailover.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_SALESDEMO, SalesDemoFlag.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_ALLOWHOMEMODE, AllowHomeMode.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_ALLOWEXPORT, AllowExport.ToString)
            .WriteWhitespace(vbCrLf)

            ' Only the encrypted form of the passphrase goes into the payload.
            .WriteElementString(ELEMENT_PASSPHRASE, basPrivate.Encrypt(PassPhrase))
            .WriteWhitespace(vbCrLf)

            ' Booleans are written as "True" or "False" via ToString.
            .WriteElementString(ELEMENT_ACTIVE, Active.ToString)
            .WriteWhitespace(vbCrLf)

            ' The Is* flags are written in this order, which differs from the order of the
            ' property declarations above.
            .WriteElementString(ELEMENT_ISFAXFROMCUSTOMTEXTENABLED, IsFaxFromCustomTextEnabled.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_ISFAXCOVERSHEETREQUIRED, IsFaxCoversheetRequired.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_FAXFROMCUSTOMTEXT, FaxFromCustomText)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_ISPATIENTINDEXINGREQUIRED, IsPatientIndexingRequired.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_ISMANUALFAXENTRYENABLED, IsManualFaxEntryEnabled.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_ISFAXVALIDATIONREQUIRED, IsFaxValidationRequired.ToString)
            .WriteWhitespace(vbCrLf)

            .WriteElementString(ELEMENT_IMAGESUBMISSIONFLAG, ImageSubmissionFlag.ToString)
            .WriteWhitespace(vbCrLf)

            ' The ServerList element is written even when Load found no servers, leaving an empty
            ' container.
            .WriteStartElement(ELEMENT_SERVERLIST)
            .WriteWhitespace(vbCrLf)

            ' Servers appear in list order, so the default server added first by Load comes first.
            If mobjServerList.Count > 0 Then
                For intServerLoop = 0 To mobjServerList.Count - 1
                    objServer = mobjServerList.Item(intServerLoop)
                    .WriteStartElement(ELEMENT_SERVER)
                    .WriteWhitespace(vbCrLf)

                    ' Per-server scalar values come first, followed by each child collection in a
                    ' fixed order.
                    .WriteElementString(ELEMENT_SERVERNAME, objServer.ServerName)
                    .WriteWhitespace(vbCrLf)

                    .WriteElementString(ELEMENT_SERVERID, objServer.ServerID.ToString)
                    .WriteWhitespace(vbCrLf)

                    .WriteElementString(ELEMENT_MACHINENAME, objServer.MachineName)
                    .WriteWhitespace(vbCrLf)

                    .WriteElementString(ELEMENT_UPLOADDIR, objServer.UploadDir)
                    .WriteWhitespace(vbCrLf)

                    .WriteElementString(ELEMENT_ISDEFAULT, objServer.IsDefault.ToString)
                    .WriteWhitespace(vbCrLf)

                    .WriteElementString(ELEMENT_FAXCERTEQUIPPED, objServer.FaxCertEquipped.ToString)
                    .WriteWhitespace(vbCrLf)

                    ' Destination codes are written from whatever the server object holds; Load
                    ' does not fill them in this class.
                    .WriteStartElement(ELEMENT_DESTCODES)
                    .WriteWhitespace(vbCrLf)

                    ' An empty collection skips the loop but still leaves an open/close DestCodes
                    ' pair.
                    If objServer.DestinationCodes.Count > 0 Then
                        For intItemLoop = 0 To objServer.DestinationCodes.Count - 1
                            objDC = objServer.DestinationCodes.Item(intItemLoop)
                            .WriteStartElement(ELEMENT_DESTCODE)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_DESTCODEID, objDC.DestinationCode.ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_DESTCODEDESC, objDC.Description)
                            .WriteWhitespace(vbCrLf)

                            .WriteEndElement() 'DestCode
                            .WriteWhitespace(vbCrLf)
                        Next intItemLoop
                    End If

                    .WriteEndElement() 'DestCodes
                    .WriteWhitespace(vbCrLf)

                    ' Fax recipients and fax favorites share the cFaxRecip type and the same four
                    ' child element names, differing only in their container and item names.
                    .WriteStartElement(ELEMENT_FAXRECIPS)
                    .WriteWhitespace(vbCrLf)

                    If objServer.FaxRecipients.Count > 0 Then
                        For intItemLoop = 0 To objServer.FaxRecipients.Count - 1
                            objRecip = objServer.FaxRecipients.Item(intItemLoop)
                            .WriteStartElement(ELEMENT_FAXRECIP)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FAXRECIPDIALID, objRecip.DialID.ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FAXRECIPGROUPNAME, objRecip.GroupName)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FAXRECIPPHONENUM, objRecip.PhoneNumber)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FAXRECIPNAME, objRecip.RecipientName)
                            .WriteWhitespace(vbCrLf)

                            .WriteEndElement() 'FaxRecip
                            .WriteWhitespace(vbCrLf)
                        Next intItemLoop
                    End If

                    .WriteEndElement() 'FaxRecips
                    .WriteWhitespace(vbCrLf)

                    .WriteStartElement(ELEMENT_FAXFAVORITES)
                    .WriteWhitespace(vbCrLf)

                    If objServer.FaxFavorites.Count > 0 Then
                        For intItemLoop = 0 To objServer.FaxFavorites.Count - 1
                            objRecip = objServer.FaxFavorites.Item(intItemLoop)
                            .WriteStartElement(ELEMENT_FAXFAVORITE)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FAXRECIPDIALID, objRecip.DialID.ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FAXRECIPGROUPNAME, objRecip.GroupName)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FAXRECIPPHONENUM, objRecip.PhoneNumber)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FAXRECIPNAME, objRecip.RecipientName)
                            .WriteWhitespace(vbCrLf)

                            .WriteEndElement() 'FaxFavorite
                            .WriteWhitespace(vbCrLf)
                        Next intItemLoop
                    End If

                    .WriteEndElement() 'FaxFavorites
                    .WriteWhitespace(vbCrLf)

                    ' Coversheet notes carry their numeric IDs as text and user, subject and body
                    ' as given.
                    .WriteStartElement(ELEMENT_CSNOTES)
                    .WriteWhitespace(vbCrLf)

                    If objServer.CoversheetNotes.Count > 0 Then
                        For intItemLoop = 0 To objServer.CoversheetNotes.Count - 1
                            objNote = objServer.CoversheetNotes.Item(intItemLoop)
                            .WriteStartElement(ELEMENT_CSNOTE)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_CSNOTEID, objNote.NoteID.ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_CSNOTETYPEID, objNote.NoteTypeID.ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_CSNOTEUSERID, objNote.UserID)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_CSNOTESUBJECT, objNote.Subject)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_CSNOTEBODY, objNote.Body)
                            .WriteWhitespace(vbCrLf)

                            .WriteEndElement() 'CSNote
                            .WriteWhitespace(vbCrLf)
                        Next intItemLoop
                    End If

                    .WriteEndElement() 'CSNotes
                    .WriteWhitespace(vbCrLf)

                    ' TeamID is written directly as text while ServerID is converted with
                    ' ToString.
                    .WriteStartElement(ELEMENT_TEAMLIST)
                    .WriteWhitespace(vbCrLf)

                    If objServer.TeamList.Count > 0 Then
                        For intItemLoop = 0 To objServer.TeamList.Count - 1
                            objTeam = objServer.TeamList.Item(intItemLoop)
                            .WriteStartElement(ELEMENT_TEAM)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_TEAMID, objTeam.TeamID)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_TEAMDESCRIPTION, objTeam.Description)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_TEAMHOSPITAL, objTeam.Hospital)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_TEAMDEPARTMENT, objTeam.Department)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_TEAMSERVERID, objTeam.ServerID.ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_TEAMFAXCERTEQUIPPED, objTeam.FaxCertEquipped.ToString)
                            .WriteWhitespace(vbCrLf)

                            ' No line break is written after IsDefaultTeam, so the closing Team
                            ' tag follows it on the same line.
                            .WriteElementString(ELEMENT_ISDEFAULTTEAM, objTeam.IsDefault.ToString)

                            .WriteEndElement() 'Team
                            .WriteWhitespace(vbCrLf)
                        Next intItemLoop
                    End If

                    .WriteEndElement() 'TeamList
                    .WriteWhitespace(vbCrLf)

                    ' Each notification recipient gets its own SecGroup element; it is filled only
                    ' for group recipients.
                    .WriteStartElement(ELEMENT_NOTIFYLIST)
                    .WriteWhitespace(vbCrLf)

                    If objServer.NotificationList.Count > 0 Then
                        For intItemLoop = 0 To objServer.NotificationList.Count - 1
                            objNotifyRecip = objServer.NotificationList.Item(intItemLoop)
                            .WriteStartElement(ELEMENT_NOTIFYRECIP)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_NOTIFYRECIPID, objNotifyRecip.RecipientID)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_NOTIFYRECIPNAME, objNotifyRecip.RecipientName)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_NOTIFYRECIPTYPE, objNotifyRecip.RecipientType)
                            .WriteWhitespace(vbCrLf)

                            .WriteStartElement(ELEMENT_NOTIFYRECIPSECGROUP)
                            .WriteWhitespace(vbCrLf)

                            ' Type "S" in either case lists group members inside SecGroup; e.g. an
                            ' "s" recipient with two members gets two nested NotifyRecip entries,
                            ' while any other type leaves SecGroup empty.
                            If objNotifyRecip.RecipientType.ToUpper() = "S" Then
                                If objNotifyRecip.SecGroup.Count > 0 Then
                                    For intSubItemLoop = 0 To objNotifyRecip.SecGroup.Count - 1
                                        objGrpNotifyRecip = objNotifyRecip.SecGroup.Item(intSubItemLoop)
                                        .WriteStartElement(ELEMENT_NOTIFYRECIP)
                                        .WriteWhitespace(vbCrLf)

                                        .WriteElementString(ELEMENT_NOTIFYRECIPID, objGrpNotifyRecip.RecipientID)
                                        .WriteWhitespace(vbCrLf)

                                        .WriteElementString(ELEMENT_NOTIFYRECIPNAME, objGrpNotifyRecip.RecipientName)
                                        .WriteWhitespace(vbCrLf)

                                        .WriteElementString(ELEMENT_NOTIFYRECIPTYPE, objGrpNotifyRecip.RecipientType)
                                        .WriteWhitespace(vbCrLf)

                                        .WriteEndElement() 'NotifyRecip
                                        .WriteWhitespace(vbCrLf)
                                    Next
                                End If
                            End If

                            .WriteEndElement() 'SecGroup
                            .WriteWhitespace(vbCrLf)

                            .WriteEndElement() 'NotifyRecip
                            .WriteWhitespace(vbCrLf)
                        Next intItemLoop
                    End If

                    .WriteEndElement() 'NotifyList
                    .WriteWhitespace(vbCrLf)

                    ' PayerList holds plain strings, each wrapped in its own Payer element.
                    .WriteStartElement(ELEMENT_PAYERLIST)
                    .WriteWhitespace(vbCrLf)

                    If objServer.PayerList.Count > 0 Then
                        For intItemLoop = 0 To objServer.PayerList.Count - 1
                            .WriteStartElement(ELEMENT_PAYER)
                            .WriteWhitespace(vbCrLf)

                            ' Like IsDefaultTeam, no line break follows PayerName before the
                            ' closing tag.
                            .WriteElementString(ELEMENT_PAYERNAME, objServer.PayerList.Item(intItemLoop))

                            .WriteEndElement() 'Payer
                            .WriteWhitespace(vbCrLf)
                        Next intItemLoop
                    End If

                    .WriteEndElement() 'PayerList
                    .WriteWhitespace(vbCrLf)

                    ' Each custom field writes its scalar values and then a FieldValueItems list
                    ' of its allowed values, one FieldValue per item.
                    .WriteStartElement(ELEMENT_CUSTOMFIELDS)
                    .WriteWhitespace(vbCrLf)

                    If objServer.CustomFields.Count > 0 Then
                        For intItemLoop = 0 To objServer.CustomFields.Count - 1
                            objCustomField = objServer.CustomFields.Item(intItemLoop)
                            .WriteStartElement(ELEMENT_CUSTOMFIELD)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FIELDID, objCustomField.FieldID.ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FIELDTYPE, objCustomField.FieldType)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_FIELDNAME, objCustomField.FieldName)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_DEFAULTVALUE, objCustomField.DefaultValue)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_REQUIRED, objCustomField.Required.ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_ACTUALVALUE, objCustomField.ActualValue)
                            .WriteWhitespace(vbCrLf)

                            .WriteStartElement(ELEMENT_FIELDVALUEITEMS)
                            .WriteWhitespace(vbCrLf)

                            If objCustomField.CustomFieldValues.Count > 0 Then
                                For intSubItemLoop = 0 To objCustomField.CustomFieldValues.Count - 1
                                    .WriteStartElement(ELEMENT_FIELDVALUEITEM)
                                    .WriteWhitespace(vbCrLf)

                                    .WriteElementString(ELEMENT_FIELDVALUE, objCustomField.CustomFieldValues.Item(intSubItemLoop))
                                    .WriteWhitespace(vbCrLf)

                                    .WriteEndElement() 'FieldValueItem
                                    .WriteWhitespace(vbCrLf)
                                Next
                            End If

                            .WriteEndElement() 'FieldValueItems
                            .WriteWhitespace(vbCrLf)

                            .WriteEndElement() 'CustomField
                            .WriteWhitespace(vbCrLf)

                        Next intItemLoop
                    End If

                    .WriteEndElement() 'CustomFields
                    .WriteWhitespace(vbCrLf)

                    .WriteStartElement(ELEMENT_STANDARDFIELDS)
                    .WriteWhitespace(vbCrLf)

                    If objServer.StandardFields.Count > 0 Then
                        For intItemLoop = 0 To objServer.StandardFields.Count - 1
                            objStandardField = objServer.StandardFields.Item(intItemLoop)
                            .WriteStartElement(ELEMENT_STANDARDFIELD)
                            .WriteWhitespace(vbCrLf)

                            ' FieldID is converted to Integer before ToString so the element holds
                            ' its numeric form.
                            .WriteElementString(ELEMENT_STANDARDFIELDID, CType(objStandardField.FieldID, Integer).ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_STANDARDFIELDREQUIRED, objStandardField.IsRequired.ToString)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_STANDARDFIELDDESCRIPTION, objStandardField.Description)
                            .WriteWhitespace(vbCrLf)

                            .WriteEndElement() 'StandardField
                            .WriteWhitespace(vbCrLf)

                        Next intItemLoop
                    End If

                    .WriteEndElement() 'StandardFields
                    .WriteWhitespace(vbCrLf)

                    ' The blacklist writes only the fax number of each entry.
                    .WriteStartElement(ELEMENT_BLACKLIST)
                    .WriteWhitespace(vbCrLf)

                    If objServer.BlackList.Count > 0 Then
                        For intItemLoop = 0 To objServer.BlackList.Count - 1
                            objBlackListNumber = objServer.BlackList.Item(intItemLoop)
                            .WriteStartElement(ELEMENT_BLACKLISTNUMBER)
                            .WriteWhitespace(vbCrLf)

                            .WriteElementString(ELEMENT_NUMBER, objBlackListNumber.FaxNumber)
                            .WriteWhitespace(vbCrLf)

                            .WriteEndElement() 'BlackListNumber
                            .WriteWhitespace(vbCrLf)

                        Next intItemLoop
                    End If

                    .WriteEndElement() 'BlackList
                    .WriteWhitespace(vbCrLf)

                    .WriteEndElement() 'Server
                    .WriteWhitespace(vbCrLf)
                Next intServerLoop
            End If

            ' The remaining end calls close ServerList, User and Payload in reverse order of
            ' opening; dropping one would leave an element open.
            .WriteEndElement() 'ServerList
            .WriteWhitespace(vbCrLf)

            .WriteEndElement() 'User
            .WriteWhitespace(vbCrLf)

            .WriteEndElement() 'Payload
            .WriteWhitespace(vbCrLf)

            ' WriteEndDocument closes any elements still open, and Flush pushes buffered output
            ' into the stream so the byte copy below sees the complete document.
            .WriteEndDocument()
            .Flush()
        End With

        ' An upper bound of Length - 1 gives an array exactly Length bytes long.
        bytUserStream = New Byte(CInt(ms.Length - 1)) {}
        ' The writer left the stream position at the end; without rewinding, Read would copy
        ' nothing.
        ms.Seek(0, SeekOrigin.Begin)
        ' A single Read is relied on to fill the whole array from the MemoryStream.
        ms.Read(bytUserStream, 0, CInt(ms.Length))
        ' The bytes are decoded as UTF-8, matching the writer's encoding.
        mstrUserXMLOutput = System.Text.Encoding.UTF8.GetString(bytUserStream, 0, bytUserStream.Length)

        ' Closing the writer also closes the underlying stream, so this must come after the bytes
        ' have been copied.
        xtwUser.Close()
        ' Returns the whole document as text, including the XML declaration and the CRLF layout.
        Return mstrUserXMLOutput

    End Function

End Class
