' Holds the connection details of one server and fills a set of per-server lists from SQL Server:
' destination codes, fax recipients and favorites, coversheet notes, a blacklist, teams,
' notification recipients with their group members, custom and standard fields, and payers. Each
' loader builds either a local name under voicert or, when not running local, a remote name that
' routes through a linked server named from the server ID, then reads rows into a collection
' exposed by a matching property. ServerID must be set, directly or through Load, before any
' remote load, because every remote command text is built from it. Load uses the connection given
' to the constructor, while the other loaders take a connection as an argument. Exceptions are
' caught and logged, and the functions among the loaders return False instead of throwing.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Data.SqlClient

Public Class cServerRP8

    ''' <summary>
    ''' Every catch block checks this for Nothing before writing, so an instance built with no
    ''' logger simply drops its errors.
    ''' </summary>
    Private mobjLog As Logger
    Private mstrServerName As String = ""
    Private mintServerID As Integer = 0
    Private mstrMachineName As String = ""
    Private mstrUploadDir As String = ""
    Private mflgIsDefault As Boolean = False
    Private mstrIPAddress As String = ""
    Private mstrFTPUserName As String = ""
    Private mstrFTPPassword As String = ""
    Private mstrSQLUserID As String = ""
    Private mstrSQLPassword As String = ""
    ''' <summary>
    ''' Set only by the second constructor and used only by Load; every other loader takes its
    ''' connection as an argument.
    ''' </summary>
    Private mobjDBConn As SqlClient.SqlConnection
    Private mflgFaxCertEquipped As Boolean = False
    Private mobjDestCodes As cDestCodes
    Private mobjFaxRecips As cFaxRecips
    Private mobjFaxFavorites As cFaxRecips
    Private mobjCSNotes As cNotes
    Private mobjTeams As cTeamList
    Private mobjNotifyList As cNotifyList
    Private mobjCustomFields As cCustomFields
    Private mobjStandardFields As cStandardFields
    Private mobjPayerList As cPayerList
    Private mobjBlackList As cBlackList
    ''' <summary>
    ''' When True, names are local (voicert.dbo...) and queried directly. When False they are
    ''' prefixed with "server" plus the server ID, e.g. ServerID 12 gives
    ''' server12.voicert.dbo.FC_GetSpeedDials, or the query is wrapped in openquery(SERVER12,...).
    ''' GetTNBlock takes its own flag instead of this one.
    ''' </summary>
    Private mflgRunAsLocal As Boolean = False

    ''' <summary>
    ''' Creates every list collection except standard fields, which stay Nothing until
    ''' LoadStandardFields runs. The stored connection stays Nothing, so Load on an instance built
    ''' this way cannot execute its command; the error is logged and Load returns False.
    ''' </summary>
    Public Sub New(ByVal pRunAsLocal As Boolean, _
                   ByVal pLog As Logger)

        mobjLog = pLog
        mflgRunAsLocal = pRunAsLocal

        mobjDestCodes = New cDestCodes
        mobjTeams = New cTeamList
        mobjNotifyList = New cNotifyList
        mobjCustomFields = New cCustomFields
        mobjPayerList = New cPayerList
        mobjFaxRecips = New cFaxRecips
        mobjFaxFavorites = New cFaxRecips
        mobjBlackList = New cBlackList
        mobjCSNotes = New cNotes

    End Sub

    ''' <summary>
    ''' Same setup as the other constructor, but keeps the caller's connection for Load. The object
    ''' never opens or closes it, so the caller must pass it already open and owns its lifetime.
    ''' </summary>
    Public Sub New(ByRef pConn As SqlConnection, _
                   ByRef pLog As Logger, _
                   ByVal pRunAsLocal As Boolean)

        mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
        mobjLog = pLog
        mobjDestCodes = New cDestCodes
        mobjTeams = New cTeamList
        mobjNotifyList = New cNotifyList
        mobjCustomFields = New cCustomFields
        mobjPayerList = New cPayerList
        mobjFaxRecips = New cFaxRecips
        mobjFaxFavorites = New cFaxRecips
        mobjBlackList = New cBlackList
        mobjCSNotes = New cNotes

    End Sub

    Public Property ServerName() As String
        Get
            Return mstrServerName
        End Get
        Set(value As String)
            mstrServerName = value
        End Set
    End Property

    ''' <summary>
    ''' Server number used to build every remote object name and openquery target; Load sets it from
    ''' its argument, not from the returned row.
    ''' </summary>
    Public Property ServerID() As Integer
        Get
            Return mintServerID
        End Get
        Set(value As Integer)
            mintServerID = value
        End Set
    End Property

    Public Property MachineName() As String
        Get
            Return mstrMachineName
        End Get
        Set(value As String)
            mstrMachineName = value
        End Set
    End Property

    Public Property UploadDir() As String
        Get
            Return mstrUploadDir
        End Get
        Set(value As String)
            mstrUploadDir = value
        End Set
    End Property

    Public Property IsDefault() As Boolean
        Get
            Return mflgIsDefault
        End Get
        Set(value As Boolean)
            mflgIsDefault = value
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            Return mstrIPAddress
        End Get
        Set(value As String)
            mstrIPAddress = value
        End Set
    End Property

    Public Property FTPUserName() As String
        Get
            Return mstrFTPUserName
        End Get
        Set(value As String)
            mstrFTPUserName = value
        End Set
    End Property

    Public Property FTPPassword() As String
        Get
            Return mstrFTPPassword
        End Get
        Set(value As String)
            mstrFTPPassword = value
        End Set
    End Property

    Public Property SQLUserID() As String
        Get
            Return mstrSQLUserID
        End Get
        Set(value As String)
            mstrSQLUserID = value
        End Set
    End Property

    Public Property SQLPassword() As String
        Get
            Return mstrSQLPassword
        End Get
        Set(value As String)
            mstrSQLPassword = value
        End Set
    End Property

    Public Property FaxCertEquipped() As Boolean
        Get
            Return mflgFaxCertEquipped
        End Get
        Set(value As Boolean)
            mflgFaxCertEquipped = value
        End Set
    End Property

    ''' <summary>
    ''' Filled by LoadDestinationCodes, which recreates it, and extended by LoadFaxRecipients, which
    ''' adds to whatever instance is current.
    ''' </summary>
    Public Property DestinationCodes() As cDestCodes
        Get
            Return mobjDestCodes
        End Get
        Set(value As cDestCodes)
            mobjDestCodes = value
        End Set
    End Property

    Public Property TeamList() As cTeamList
        Get
            Return mobjTeams
        End Get
        Set(value As cTeamList)
            mobjTeams = value
        End Set
    End Property

    Public Property NotificationList() As cNotifyList
        Get
            Return mobjNotifyList
        End Get
        Set(value As cNotifyList)
            mobjNotifyList = value
        End Set
    End Property

    Public Property CustomFields() As cCustomFields
        Get
            Return mobjCustomFields
        End Get
        Set(value As cCustomFields)
            mobjCustomFields = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until LoadStandardFields creates it, since neither constructor does.
    ''' </summary>
    Public Property StandardFields() As cStandardFields
        Get
            Return mobjStandardFields
        End Get
        Set(value As cStandardFields)
            mobjStandardFields = value
        End Set
    End Property

    Public Property PayerList() As cPayerList
        Get
            Return mobjPayerList
        End Get
        Set(value As cPayerList)
            mobjPayerList = value
        End Set
    End Property

    Public Property FaxRecipients() As cFaxRecips
        Get
            Return mobjFaxRecips
        End Get
        Set(value As cFaxRecips)
            mobjFaxRecips = value
        End Set
    End Property

    ''' <summary>
    ''' Same collection type as FaxRecipients; LoadFaxFavorites appends to it without recreating it.
    ''' </summary>
    Public Property FaxFavorites() As cFaxRecips
        Get
            Return mobjFaxFavorites
        End Get
        Set(value As cFaxRecips)
            mobjFaxFavorites = value
        End Set
    End Property

    Public Property BlackList() As cBlackList
        Get
            Return mobjBlackList
        End Get
        Set(value As cBlackList)
            mobjBlackList = value
        End Set
    End Property

    Public Property CoversheetNotes() As cNotes
        Get
            Return mobjCSNotes
        End Get
        Set(value As cNotes)
            mobjCSNotes = value
        End Set
    End Property

    ''' <summary>
    ''' Runs SK_ServerListForUser and copies the first row's FTP, address, machine, name and SQL
    ''' credential columns into the properties. Returns False when no row comes back or on any
    ''' error. UploadDir, IsDefault and FaxCertEquipped are not touched here.
    ''' </summary>
    Public Function Load(ByVal pServerID As Integer) As Boolean

        Dim blnResult As Boolean = False
        Dim lstrSQL As String = ""
        Dim lobjPrm As SqlParameter
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing

        Try
            lstrSQL = "SK_ServerListForUser"
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, mobjDBConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            ' Parameter values are fixed for this lookup: an empty user ID and a default server of
            ' 0, with the requested server ID as the only varying input.
            lobjPrm = lobjCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 10)
            lobjPrm.Value = ""
            lobjPrm = lobjCmd.Parameters.Add("@DefaultServerID", SqlDbType.Int)
            lobjPrm.Value = 0
            lobjPrm = lobjCmd.Parameters.Add("@ServerID", SqlDbType.Int)
            lobjPrm.Value = pServerID
            lobjData = lobjCmd.ExecuteReader()
            ' Only the first row is read and any further rows are ignored. Appending "" turns a
            ' null column into an empty string instead of failing.
            If lobjData.Read Then
                FTPPassword = lobjData.Item("FTPPassword") & ""
                FTPUserName = lobjData.Item("FTPUserName") & ""
                IPAddress = lobjData.Item("IPAddress") & ""
                MachineName = lobjData.Item("MachineName") & ""
                ' Stored from the argument; the row's own columns are not checked against it.
                ServerID = pServerID
                ServerName = lobjData.Item("ServerName") & ""
                SQLUserID = lobjData.Item("SQLUserID") & ""
                SQLPassword = lobjData.Item("SQLPassword") & ""
                blnResult = True
            Else
                blnResult = False
            End If

        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(ex, Nothing)
        End Try
        ' Runs after the Try, so the reader is closed on success, when no row came back and after
        ' a logged error.
        Utilities.CloseDataReader(lobjData)
        Return blnResult

    End Function

    ''' <summary>
    ''' Recreates the destination code collection, then loads DialID and Description from the speed
    ''' dial master ordered by DialID. A null DialID fails the Integer conversion, which ends the
    ''' loop, keeps the rows read so far and returns False.
    ''' </summary>
    Public Function LoadDestinationCodes(ByVal pConn As SqlClient.SqlConnection) As Boolean

        Dim lobjSB As New StringBuilder(200)
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrSQL As String
        Dim lintDestCode As Integer = 0
        Dim lstrDestName As String = ""
        Dim blnResult As Boolean = False

        ' Created before the query runs, so a failed query leaves an empty collection rather than
        ' the previous codes.
        mobjDestCodes = New cDestCodes

        If mflgRunAsLocal Then
            lobjSB.Append("SELECT DialID, Description FROM voicert.dbo.FC_SpeedDialsMaster order by DialID")
        Else
            ' The remote form nests the whole query inside openquery on the linked server, e.g.
            ' ServerID 12 gives SELECT DialID, Description FROM openquery(SERVER12,'SELECT ...
            ' order by DialID').
            lobjSB.Append("SELECT DialID, Description FROM openquery(SERVER")
            lobjSB.Append(mintServerID.ToString)
            lobjSB.Append(",'SELECT DialID, Description FROM voicert.dbo.FC_SpeedDialsMaster order by DialID')")
        End If
        lstrSQL = lobjSB.ToString

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lintDestCode = lobjData.Item("DialID")
                lstrDestName = lobjData.Item("Description") & ""
                mobjDestCodes.Add(lintDestCode, lstrDestName)
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                ' The failing SQL text goes into the log entry, so the exact local or remote name
                ' that was tried can be seen.
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return blnResult

    End Function

    ''' <summary>
    ''' Recreates the recipient collection and calls FC_GetSpeedDials. Each row adds a recipient
    ''' with its dial ID, description, phone and destination name, and a new dial ID also adds a
    ''' destination code to the current DestinationCodes collection. Calling LoadDestinationCodes
    ''' afterwards replaces the codes added here.
    ''' </summary>
    Public Function LoadFaxRecipients(ByVal pConn As SqlClient.SqlConnection) As Boolean

        Dim lobjSB As New StringBuilder(200)
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrSQL As String = ""
        Dim lintDestCode As Integer = 0
        ' Starts at -100, so the first row's dial ID counts as new unless it is itself -100.
        Dim lintLastDestCode As Integer = -100
        Dim lstrName As String = ""
        Dim lstrPhoneNo As String = ""
        Dim lstrDestName As String = ""
        Dim blnResult As Boolean = False

        mobjFaxRecips = New cFaxRecips

        If mflgRunAsLocal Then
            lstrSQL = "voicert.dbo.FC_GetSpeedDials"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.FC_GetSpeedDials")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            ' Remote procedures are called by a four-part name through the linked server, so
            ' CommandType stays StoredProcedure in both modes.
            lobjCmd.CommandType = CommandType.StoredProcedure
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lintDestCode = lobjData.Item("DialID")
                lstrName = lobjData.Item("Description") & ""
                lstrPhoneNo = lobjData.Item("PhoneNum") & ""
                lstrDestName = lobjData.Item("DestName") & ""
                mobjFaxRecips.Add(lintDestCode, lstrName, lstrPhoneNo, lstrDestName)
                ' Only consecutive repeats are skipped. Rows with dial IDs 5, 5, 7 add codes 5 and
                ' 7 once each, but 5, 7, 5 would add 5 twice, so this relies on the procedure
                ' returning rows grouped by dial ID.
                If lintDestCode <> lintLastDestCode Then
                    mobjDestCodes.Add(lintDestCode, lstrName)
                    lintLastDestCode = lintDestCode
                End If
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return blnResult

    End Function

    ''' <summary>
    ''' Calls FaxDestinationFavorites_Retrieve for a user and team and adds each favorite, using its
    ''' destination name for both name arguments. The collection is not recreated here, so repeated
    ''' calls add to the favorites already held.
    ''' </summary>
    Public Function LoadFaxFavorites(ByVal pConn As SqlClient.SqlConnection, _
                                     ByVal pRHAID As String, _
                                     ByVal pTeamID As String) As Boolean

        Dim lobjSB As New StringBuilder(200)
        Dim lobjCmd As SqlCommand
        Dim lobjPrm As SqlParameter
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrSQL As String = ""
        Dim lintDestCode As Integer = 0
        Dim lstrName As String = ""
        Dim lstrPhoneNo As String = ""
        Dim blnResult As Boolean = False

        If mflgRunAsLocal Then
            lstrSQL = "voicert.dbo.FaxDestinationFavorites_Retrieve"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.FaxDestinationFavorites_Retrieve")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            ' At most 7 characters of the user ID are sent, since the parameter size caps the
            ' value.
            lobjPrm = lobjCmd.Parameters.Add("@UserID", SqlDbType.VarChar, 7)
            lobjPrm.Value = pRHAID
            lobjPrm = lobjCmd.Parameters.Add("@TeamID", SqlDbType.VarChar, 10)
            lobjPrm.Value = pTeamID
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                ' The favorite's own ID becomes the code passed to Add, and these codes are not
                ' added to DestinationCodes.
                lintDestCode = lobjData.Item("FaxDestinationFavoriteID")
                lstrName = lobjData.Item("DestName") & ""
                lstrPhoneNo = lobjData.Item("PhoneNum") & ""
                mobjFaxFavorites.Add(lintDestCode, lstrName, lstrPhoneNo, lstrName)
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return blnResult

    End Function

    ''' <summary>
    ''' Recreates the notes collection and fetches notes for the user, storing each note's GUID,
    ''' type, subject and body. The user ID stored with each note is taken from the argument rather
    ''' than from the row.
    ''' </summary>
    Public Function LoadCoversheetNotes(ByVal pConn As SqlClient.SqlConnection, _
                                        ByVal pRHAID As String) As Boolean

        Dim lobjSB As New StringBuilder(200)
        Dim lobjCmd As SqlCommand
        Dim lobjPrm As SqlParameter
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrSQL As String = ""
        Dim lguidID As Guid
        Dim lintTypeID As Integer = 1
        Dim lstrUserID As String = ""
        Dim lstrSubject As String = ""
        Dim lstrBody As String = ""
        Dim blnResult As Boolean = False

        mobjCSNotes = New cNotes

        If mflgRunAsLocal Then
            lstrSQL = "voicert.dbo.Notes_Retrieve"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.Notes_Retrieve")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            lobjPrm = lobjCmd.Parameters.Add("@NoteTypeID", SqlDbType.SmallInt)
            ' Note type 1 is hard-coded, so only that type is loaded.
            lobjPrm.Value = 1
            lobjPrm = lobjCmd.Parameters.Add("@UserID", SqlDbType.VarChar, 10)
            lobjPrm.Value = pRHAID
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                ' DirectCast requires the column to hold a Guid; a null NoteID throws, which ends
                ' the load and returns False with earlier notes kept.
                lguidID = DirectCast(lobjData.Item("NoteID"), Guid)
                lintTypeID = lobjData.Item("NoteTypeID")
                lstrUserID = pRHAID
                lstrSubject = lobjData.Item("Subject") & ""
                lstrBody = lobjData.Item("Body") & ""
                mobjCSNotes.Add(lguidID, lintTypeID, lstrUserID, lstrSubject, lstrBody)
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return blnResult

    End Function

    ''' <summary>
    ''' Recreates the blacklist and loads the fax numbers of blacklist type 1. A null number becomes
    ''' an empty string and is still added.
    ''' </summary>
    Public Function LoadBlackList(ByVal pConn As SqlClient.SqlConnection) As Boolean

        Dim lobjSB As New StringBuilder(200)
        Dim lobjCmd As SqlCommand
        Dim lobjPrm As SqlParameter
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrSQL As String = ""
        Dim lstrPhoneNo As String = ""
        Dim blnResult As Boolean = False

        mobjBlackList = New cBlackList

        If mflgRunAsLocal Then
            lstrSQL = "voicert.dbo.FC_Blacklist_RetrieveByType"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.FC_Blacklist_RetrieveByType")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            lobjPrm = lobjCmd.Parameters.Add("@BlacklistTypeID", SqlDbType.Int)
            lobjPrm.Value = 1
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lstrPhoneNo = lobjData.Item("FaxNumber") & ""
                mobjBlackList.Add(lstrPhoneNo)
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return blnResult

    End Function

    ''' <summary>
    ''' Recreates the team list and calls TeamListForUser for the user, adding one team per row.
    ''' </summary>
    Public Function LoadTeamList(ByVal pConn As SqlClient.SqlConnection, _
                                 ByVal pRHAID As String) As Boolean

        Dim blnResult As Boolean = False
        Dim lstrSQL As String = ""
        Dim lobjPrm As SqlParameter
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrDefaultTeam As String = ""
        Dim lintItemFlags As Integer = 0
        Dim lobjSB As New StringBuilder(200)
        Dim lstrTeamID As String = ""
        Dim lstrTeamDesc As String = ""
        Dim lstrHospName As String = ""
        Dim lstrDeptName As String = ""
        Dim lflgFaxEnabled As Boolean = False
        Dim lflgDefaultTeam As Boolean = False

        mobjTeams = New cTeamList

        If mflgRunAsLocal Then
            lstrSQL = "voicert.dbo.TeamListForUser"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.TeamListForUser")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            lobjPrm = lobjCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 11)
            lobjPrm.Value = pRHAID
            lobjPrm = lobjCmd.Parameters.Add("@TWSGApp", SqlDbType.Char, 2)
            ' The application code is fixed to SK for every team lookup.
            lobjPrm.Value = "SK"
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lstrTeamID = lobjData.Item("Team") & ""
                lstrTeamID = lstrTeamID.Trim
                lstrTeamDesc = lobjData.Item("Description") & ""
                lstrHospName = lobjData.Item("HospitalName") & ""
                lstrDeptName = lobjData.Item("DepartmentName") & ""
                ' Any positive FaxOptions value enables fax: 0 gives False and 3 gives True. A
                ' null value fails the Integer conversion and ends the load.
                lintItemFlags = lobjData.Item("FaxOptions")
                lflgFaxEnabled = lintItemFlags > 0
                lstrDefaultTeam = lobjData.Item("DefaultTeam") & ""
                lstrDefaultTeam = lstrDefaultTeam.Trim
                ' Each row carries the user's default team, so the team whose trimmed ID equals it
                ' is flagged. For example, Team "ICU  " and DefaultTeam "ICU" both trim to ICU and
                ' match.
                lflgDefaultTeam = (lstrDefaultTeam = lstrTeamID)
                ' Each team records the current mintServerID, the same value used to build the
                ' remote name.
                mobjTeams.Add(lstrTeamID, lstrTeamDesc, lstrHospName, lstrDeptName, _
                              mintServerID, lflgFaxEnabled, lflgDefaultTeam)
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return blnResult

    End Function

    ''' <summary>
    ''' Works in two passes: the first recreates the list from GetNotificationListExpanded, the
    ''' second fetches member lists for every group entry. The return value reflects only the first
    ''' pass; failures while loading members are logged and do not change it.
    ''' </summary>
    Public Function LoadNotificationList(ByVal pConn As SqlClient.SqlConnection, _
                                         ByVal pRHAID As String) As Boolean

        Dim blnResult As Boolean = False
        Dim lstrSQL As String = ""
        Dim lobjPrm As SqlParameter
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrDefaultTeam As String = ""
        Dim lintItemFlags As Integer = 0
        Dim lobjSB As New StringBuilder(200)
        Dim lstrUserID As String = ""
        Dim lstrName As String = ""
        Dim lstrType As String = ""
        Dim lobjRecip As cNotifyRecip
        Dim lintIdx As Integer = 0

        mobjNotifyList = New cNotifyList

        If mflgRunAsLocal Then
            ' An informational log line records which naming mode is in use before the query is
            ' built.
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(Logger.fcLogEntryTypes.fcInfo, "cServerRP8 is local", 0, Nothing)
            lstrSQL = "voicert.dbo.GetNotificationListExpanded"
        Else
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(Logger.fcLogEntryTypes.fcInfo, "cServerRP8 is NOT local", 0, Nothing)
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.GetNotificationListExpanded")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            lobjPrm = lobjCmd.Parameters.Add("@UserID", SqlDbType.VarChar, 10)
            lobjPrm.Value = pRHAID
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lstrUserID = lobjData.Item("UserID") & ""
                lstrUserID = lstrUserID.Trim
                ' A blank user ID marks a group row. Its SecGroupID becomes the recipient ID with
                ' type S; otherwise the trimmed user ID is used with type R. For example, UserID "
                ' " with SecGroupID "G7" yields recipient G7 of type S.
                If lstrUserID.Length = 0 Then
                    lstrType = "S"      'S=group
                    lstrUserID = lobjData.Item("SecGroupID") & ""
                Else
                    lstrType = "R"      'R=Individual
                End If
                lstrName = lobjData.Item("ItemName") & ""
                mobjNotifyList.Add(lstrUserID, lstrName, lstrType)
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        ' The first reader is closed before the second pass, since a connection normally allows
        ' only one open reader and the member queries use the same connection. The second pass
        ' still runs after a first-pass failure, over whatever rows were added.
        Utilities.CloseDataReader(lobjData)
        'get the group members for the groups
        Try
            ' The result of LoadNotifyRecipSecGroup is not checked, so a group whose members do
            ' not load keeps an empty or partial member list.
            For lintIdx = 0 To mobjNotifyList.Count - 1
                lobjRecip = mobjNotifyList.Item(lintIdx)
                If lobjRecip.RecipientType = "S" Then
                    LoadNotifyRecipSecGroup(lobjRecip, pConn)
                End If
            Next
        Catch ex As Exception
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(ex, Nothing)
        End Try
        Return blnResult

    End Function

    ''' <summary>
    ''' Replaces the recipient's member list and fills it with the active users of its security
    ''' group, ordered by last then first name. Each member is added as type R, with the name built
    ''' as LastName, FirstName.
    ''' </summary>
    Private Function LoadNotifyRecipSecGroup(ByRef pRecip As cNotifyRecip, _
                                             ByVal pConn As SqlClient.SqlConnection) As Boolean

        Dim blnResult As Boolean = False
        Dim lstrSQL As String = ""
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrUserID As String = ""
        Dim lintItemFlags As Integer = 0
        Dim lobjSB As New StringBuilder(200)
        Dim lstrName As String = ""
        Dim lstrTYpe As String = ""
        Dim lstrTeamID As String = ""

        pRecip.SecGroup = New cNotifyList

        If mflgRunAsLocal Then
            ' The local query passes the group ID as a command parameter. The remote form cannot,
            ' because openquery takes only a literal query string.
            lobjSB.Append("SELECT S.RHA_ID as UserID, null, R.LastName + ', ' + R.FirstName as ItemName, R.HomeTeam as HomeTeamID, T.Description as HomeTeamDescription ")
            lobjSB.Append("FROM Voicert.dbo.SecGroupMembers S INNER JOIN Voicert.dbo.RHA R ON R.RHA_ID = S.RHA_ID INNER JOIN Voicert.dbo.TeamMaster T ON T.Team = R.HomeTeam ")
            lobjSB.Append("WHERE R.Active = 'Y' AND S.SecGroupID = @SecGroupID")
            lobjSB.Append(" ORDER BY R.LastName, R.FirstName")
        Else
            lobjSB.Append("SELECT * FROM openquery(SERVER")
            lobjSB.Append(mintServerID.ToString)
            ' Inside the openquery literal every single quote is doubled, so '', '' becomes the ',
            ' ' separator and ''Y'' becomes 'Y' on the linked server.
            lobjSB.Append(",'SELECT S.RHA_ID as UserID, null, R.LastName + '', '' + R.FirstName as ItemName, R.HomeTeam as HomeTeamID, T.Description as HomeTeamDescription ")
            lobjSB.Append("FROM Voicert.dbo.SecGroupMembers S INNER JOIN Voicert.dbo.RHA R ON R.RHA_ID = S.RHA_ID INNER JOIN Voicert.dbo.TeamMaster T ON T.Team = R.HomeTeam ")
            lobjSB.Append("WHERE R.Active = ''Y'' AND S.SecGroupID = '")
            ' The group ID is embedded in the query text after passing through
            ' Utilities.FormatDBString.
            lobjSB.Append(Utilities.FormatDBString(pRecip.RecipientID))
            lobjSB.Append("' ORDER BY R.LastName, R.FirstName')")
        End If
        lstrSQL = lobjSB.ToString

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            If mflgRunAsLocal Then
                ' Appending "" turns a Nothing recipient ID into an empty string before it is
                ' bound.
                lobjCmd.Parameters.AddWithValue("@SecGroupID", pRecip.RecipientID & "")
            End If
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lstrUserID = lobjData.Item("UserID") & ""
                lstrUserID = lstrUserID.Trim
                lstrName = lobjData.Item("ItemName") & ""
                lstrTYpe = "R"
                pRecip.SecGroup.Add(lstrUserID, lstrName, lstrTYpe)
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return blnResult

    End Function

    ''' <summary>
    ''' Fills the notification list from GetNotificationList in a single pass. Recipient ID, name
    ''' and type are taken directly from the NotificationTo, ToDescription and ToFlag columns, with
    ''' no lookup of group members. It recreates the same list that LoadNotificationList uses, so
    ''' whichever of the two runs last decides its contents.
    ''' </summary>
    Public Function LoadNotificationList_original(ByVal pConn As SqlClient.SqlConnection, _
                                                  ByVal pRHAID As String) As Boolean

        Dim blnResult As Boolean = False
        Dim lstrSQL As String = ""
        Dim lobjPrm As SqlParameter
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrDefaultTeam As String = ""
        Dim lintItemFlags As Integer = 0
        Dim lobjSB As New StringBuilder(200)
        Dim lstrUserID As String = ""
        Dim lstrName As String = ""
        Dim lstrType As String = ""

        mobjNotifyList = New cNotifyList

        If mflgRunAsLocal Then
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(Logger.fcLogEntryTypes.fcInfo, "cServerRP8 is local", 0, Nothing)
            lstrSQL = "voicert.dbo.GetNotificationList"
        Else
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(Logger.fcLogEntryTypes.fcInfo, "cServerRP8 is NOT local", 0, Nothing)
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.GetNotificationList")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            lobjPrm = lobjCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 11)
            lobjPrm.Value = pRHAID
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lstrUserID = lobjData.Item("NotificationTo") & ""
                lstrUserID = lstrUserID.Trim
                lstrName = lobjData.Item("ToDescription") & ""
                lstrType = lobjData.Item("ToFlag") & ""
                mobjNotifyList.Add(lstrUserID, lstrName, lstrType)
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return blnResult

    End Function

    ''' <summary>
    ''' Recreates the custom field list from Custom.GetFields for the user and keeps only image or
    ''' untyped records. Each default value is checked against its field type, and then choice
    ''' values are loaded for select fields. The second pass runs even when the first failed, and
    ''' its per-field errors are only logged.
    ''' </summary>
    Public Function LoadCustomFields(ByVal pConn As SqlClient.SqlConnection, _
                                     ByVal pRHAID As String) As Boolean

        Dim blnResult As Boolean = False
        Dim lstrSQL As String = ""
        Dim lobjPrm As SqlParameter
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrDefaultValue As String = ""
        Dim lobjSB As New StringBuilder(200)
        Dim lobjField As cCustomField
        Dim lintIdx As Integer = 0
        Dim lstrRecordType As String = ""

        mobjCustomFields = New cCustomFields

        If mflgRunAsLocal Then
            lstrSQL = "voicert.Custom.GetFields"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.Custom.GetFields")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            lobjPrm = lobjCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 11)
            lobjPrm.Value = pRHAID
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lstrRecordType = lobjData.Item("RecordType") & ""
                ' RecordType is compared in upper case, so image and Image both match. A null
                ' RecordType becomes empty and is kept too; all other record types are skipped.
                If lstrRecordType.ToUpper = "IMAGE" Or _
                   String.IsNullOrEmpty(lstrRecordType) Then
                    lobjField = mobjCustomFields.Add
                    lobjField.FieldID = lobjData.Item("FieldID")
                    lobjField.FieldType = lobjData.Item("FieldType") & ""
                    lobjField.FieldName = lobjData.Item("FieldName") & ""
                    lobjField.Required = lobjData.Item("Required")
                    lstrDefaultValue = lobjData.Item("DefaultValue") & ""
                    ' Type codes are compared exactly, so a lower-case code falls to Case Else and
                    ' keeps its default unchecked.
                    Select Case lobjField.FieldType
                        Case "T"
                            lobjField.DefaultValue = lstrDefaultValue
                        Case "D"
                            ' An invalid date or number is not assigned at all, so the field keeps
                            ' whatever default it was created with. For example, type N with
                            ' "12.5" is stored, but with "abc" it is not.
                            If IsDate(lstrDefaultValue) Then
                                lobjField.DefaultValue = lstrDefaultValue
                            End If
                        Case "B"
                            ' Boolean defaults accept only these six tokens in any case, so "yes"
                            ' is kept. Anything else, including an empty value, is stored as an
                            ' empty string.
                            Select Case lstrDefaultValue.ToUpper
                                Case "1", "0", "TRUE", "FALSE", "YES", "NO"
                                    lobjField.DefaultValue = lstrDefaultValue
                                Case Else
                                    lobjField.DefaultValue = ""
                            End Select
                        Case "N"
                            If IsNumeric(lstrDefaultValue) Then
                                lobjField.DefaultValue = lstrDefaultValue
                            End If
                        Case "S"
                            lobjField.DefaultValue = lstrDefaultValue
                        Case Else
                            lobjField.DefaultValue = lstrDefaultValue
                    End Select
                End If
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)

        'get the select values for select type fields
        For lintIdx = 0 To mobjCustomFields.Count - 1
            lobjField = mobjCustomFields.Item(lintIdx)
            ' The type is upper-cased here, so select fields coded s or S both get their values,
            ' unlike the exact match above.
            If lobjField.FieldType.ToUpper = "S" Then
                LoadFieldValues(lobjField, pConn)
            End If
        Next

        'done
        Return blnResult

    End Function

    ''' <summary>
    ''' Creates the standard field list, the only place it is created, and fills it with the field
    ''' ID, required flag and description from StandardFieldMetaData_Retrieve for one team.
    ''' </summary>
    Public Function LoadStandardFields(ByRef pConn As SqlClient.SqlConnection, _
                                       ByVal pTeamID As String) As Boolean

        Dim blnResult As Boolean = False
        Dim lstrSQL As String = ""
        Dim lobjPrm As SqlParameter
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrDefaultValue As String = ""
        Dim lobjSB As New StringBuilder(200)
        Dim lobjField As cStandardField
        Dim lintIdx As Integer = 0

        mobjStandardFields = New cStandardFields

        If mflgRunAsLocal Then
            lstrSQL = "voicert.dbo.StandardFieldMetaData_Retrieve"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.StandardFieldMetaData_Retrieve")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            ' At most 10 characters of the team ID are sent.
            lobjPrm = lobjCmd.Parameters.Add("@Team", SqlDbType.VarChar, 10)
            lobjPrm.Value = pTeamID
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lobjField = mobjStandardFields.Add
                lobjField.FieldID = lobjData.Item("StandardFieldID")
                lobjField.IsRequired = lobjData.Item("IsRequired")
                lobjField.Description = lobjData.Item("Description") & ""
            Loop
            blnResult = True
        Catch ex As Exception
            blnResult = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)

        'done
        Return blnResult

    End Function

    ''' <summary>
    ''' Adds the select values for one custom field, looked up by its FieldID, to that field's value
    ''' list. Being a Sub, it reports failure only through the log, and values read before an error
    ''' stay in the list.
    ''' </summary>
    Private Sub LoadFieldValues(ByRef pField As cCustomField, _
                                ByRef pConn As SqlClient.SqlConnection)

        Dim lstrSQL As String = ""
        Dim lobjPrm As SqlParameter
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lobjSB As New StringBuilder(200)
        Dim lstrValue As String = ""

        If mflgRunAsLocal Then
            lstrSQL = "voicert.custom.GetSelectFieldValues"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.custom.GetSelectFieldValues")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            lobjPrm = lobjCmd.Parameters.Add("@FieldID", SqlDbType.Int)
            lobjPrm.Value = pField.FieldID
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lstrValue = lobjData.Item("SelectValue") & ""
                ' Empty values, including nulls turned into empty strings, are skipped.
                If lstrValue.Length > 0 Then
                    pField.CustomFieldValues.Add(lstrValue)
                End If
            Loop
        Catch ex As Exception
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return

    End Sub

    ''' <summary>
    ''' Adds each non-empty insurance company name returned for the user to the payer list. The list
    ''' is created by the constructors and not here, so repeated calls add the names again.
    ''' </summary>
    Public Sub LoadPayerList(ByRef pConn As SqlClient.SqlConnection, _
                             ByVal pRHAID As String)

        Dim lstrSQL As String = ""
        Dim lobjCmd As SqlCommand
        Dim lobjData As SqlDataReader = Nothing
        Dim lobjPrm As SqlParameter
        Dim lobjSB As New StringBuilder(200)
        Dim lstrPayerName As String = ""

        If mflgRunAsLocal Then
            lstrSQL = "voicert.dbo.getPatientInsuranceValues"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.getPatientInsuranceValues")
            lstrSQL = lobjSB.ToString
        End If

        Try
            lobjCmd = New SqlClient.SqlCommand(lstrSQL, pConn)
            lobjCmd.CommandType = CommandType.StoredProcedure
            lobjPrm = lobjCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 11)
            lobjPrm.Value = pRHAID
            lobjData = lobjCmd.ExecuteReader
            Do While lobjData.Read
                lstrPayerName = lobjData.Item("InsCompName") & ""
                If lstrPayerName.Length > 0 Then
                    mobjPayerList.Add(lstrPayerName)
                End If
            Loop
        Catch ex As Exception
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSQL)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)
        Return

    End Sub

    ''' <summary>
    ''' Sets FaxCertEquipped from two existence checks. The flag becomes True if any line assignment
    ''' row has program code FX, or otherwise if any DNIS row has program code FX. Only whether a
    ''' row exists matters and no values are read; an error in either query counts as finding no
    ''' row.
    ''' </summary>
    Public Sub ResolveFaxCertStatus(ByVal pConn As SqlClient.SqlConnection)

        Dim lobjSB As New StringBuilder(200)
        Dim lobjSB2 As New StringBuilder(200)
        Dim lstrSql As String = ""
        Dim lstrSql2 As String = ""
        Dim lobjCommand As SqlCommand
        Dim lobjData As SqlDataReader = Nothing

        If mflgRunAsLocal Then
            ' Both statements are built up front, though the second runs only when the first finds
            ' nothing.
            lobjSB.Append("SELECT BegLineNo FROM voicert.dbo.LineAssignment where ProgramCode = 'FX'")
            lobjSB2.Append("SELECT DNIS FROM voicert.dbo.LineDNIS where ProgramCode = 'FX'")
        Else
            lobjSB.Append("SELECT BegLineNo FROM openquery(SERVER")
            lobjSB.Append(mintServerID.ToString)
            lobjSB.Append(",'SELECT BegLineNo FROM voicert.dbo.LineAssignment where ProgramCode = ''FX''')")
            lobjSB2.Append("SELECT DNIS FROM openquery(SERVER")
            lobjSB2.Append(mintServerID.ToString)
            lobjSB2.Append(",'SELECT DNIS FROM voicert.dbo.LineDNIS where ProgramCode = ''FX''')")
        End If
        lstrSql = lobjSB.ToString
        lstrSql2 = lobjSB2.ToString

        Try
            lobjCommand = New SqlClient.SqlCommand(lstrSql, pConn)
            lobjData = lobjCommand.ExecuteReader
            If lobjData.Read Then
                mflgFaxCertEquipped = True
            Else
                mflgFaxCertEquipped = False
            End If
        Catch ex As Exception
            mflgFaxCertEquipped = False
            If Not mobjLog Is Nothing Then
                Dim lobjDictionary As New LoggerFieldValues
                lobjDictionary.Add("SQL", lstrSql)
                mobjLog.WriteEntry(ex, lobjDictionary)
            End If
        End Try
        Utilities.CloseDataReader(lobjData)

        'if no fax lines are configured, check if there is a fax dnis
        If Not mflgFaxCertEquipped Then
            Try
                ' This fallback check runs when the line assignment query found no row or raised
                ' an error.
                lobjCommand = New SqlClient.SqlCommand(lstrSql2, pConn)
                lobjData = lobjCommand.ExecuteReader
                If lobjData.Read Then
                    mflgFaxCertEquipped = True
                Else
                    mflgFaxCertEquipped = False
                End If
            Catch ex As Exception
                mflgFaxCertEquipped = False
                If Not mobjLog Is Nothing Then
                    Dim lobjDictionary As New LoggerFieldValues
                    lobjDictionary.Add("SQL", lstrSql2)
                    mobjLog.WriteEntry(ex, lobjDictionary)
                End If
            End Try
        End If
        Utilities.CloseDataReader(lobjData)

        'done
        Return

    End Sub

    ''' <summary>
    ''' Opens its own connection from the given connection string and asks GetTrackNoBlock for a
    ''' block of track numbers for the user. The positive numbers are returned as a comma list, so
    ''' rows 101, 0, 102 give "101,102". The result is an empty string if the connection fails, the
    ''' query fails or no positive number comes back.
    ''' </summary>
    Public Function GetTNBlock(ByVal pRHAID As String, _
                               ByVal pBlockSize As Integer, _
                               ByVal pDBConnStr As String, _
                               ByVal pRunAsLocal As Boolean) As String

        Dim lstrResult As String = ""
        Dim lobjSB As New StringBuilder(100)
        Dim lstrSql As String
        Dim lobjConnection As SqlConnection = Nothing
        Dim lobjCommand As SqlCommand
        Dim lobjParam As SqlParameter
        Dim lobjData As SqlDataReader = Nothing
        Dim lstrValue As String = ""
        Dim lintCount As Integer = 0
        Dim lflgConnected As Boolean = False
        Dim lintTrackNo As Integer = 0

        'connect to the SK db
        Try
            lobjConnection = New SqlConnection(pDBConnStr)
            lobjConnection.Open()
            ' A connection failure is logged and only skips the query, so the method returns an
            ' empty string instead of throwing.
            lflgConnected = (lobjConnection.State = ConnectionState.Open)
        Catch ex As Exception
            lflgConnected = False
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(ex, Nothing)
        End Try

        'init
        If pRunAsLocal Then
            ' Naming follows the pRunAsLocal argument rather than the flag given to the
            ' constructor, while the remote prefix still comes from ServerID.
            lstrSql = "voicert.dbo.GetTrackNoBlock"
        Else
            lobjSB.Append("server")
            lobjSB.Append(ServerID.ToString)
            lobjSB.Append(".voicert.dbo.GetTrackNoBlock")
            lstrSql = lobjSB.ToString
        End If

        'get data
        If lflgConnected Then
            Try
                lobjCommand = New SqlClient.SqlCommand(lstrSql, lobjConnection)
                lobjCommand.CommandType = CommandType.StoredProcedure
                lobjParam = lobjCommand.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 11)
                lobjParam.Value = pRHAID
                lobjParam = lobjCommand.Parameters.Add("@BlockSize", SqlDbType.Int)
                lobjParam.Value = pBlockSize
                lobjData = lobjCommand.ExecuteReader
                ' A fresh builder is used for the result, so the procedure name built above does
                ' not end up in the list.
                lobjSB = New StringBuilder(400)
                Do While lobjData.Read
                    lintTrackNo = lobjData.Item("TrackNo")
                    If lintTrackNo > 0 Then
                        lintCount += 1
                        ' A comma goes before every kept number except the first, so skipped zero
                        ' values never leave empty entries.
                        If lintCount > 1 Then lobjSB.Append(",")
                        lobjSB.Append(lintTrackNo.ToString)
                    End If
                Loop
                ' A block with no positive numbers yields an empty string, the same result as a
                ' failure.
                lstrResult = lobjSB.ToString
            Catch ex As Exception
                lstrResult = ""
                If Not mobjLog Is Nothing Then
                    Dim lobjDictionary As New LoggerFieldValues
                    lobjDictionary.Add("SQL", lstrSql)
                    mobjLog.WriteEntry(ex, lobjDictionary)
                End If
            End Try
            Utilities.CloseDataReader(lobjData)
        End If
        ' Close runs whether or not the query ran, including when Open failed.
        If Not lobjConnection Is Nothing Then lobjConnection.Close()

        'done
        Return lstrResult

    End Function

End Class
