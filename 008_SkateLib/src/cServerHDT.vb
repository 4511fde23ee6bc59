' Holds the connection and login details for one server, plus the destination codes, team list and
' fax flag read from it. Unlike cServer, it loads a per-user team list through TeamListForUser,
' and its fax check falls back to a second table. Load queries the connection given to the
' constructor. LoadDestinationCodes, LoadTeamList and ResolveFaxCertStatus use a connection passed
' in, and the run-as-local flag chooses direct voicert access or linked-server access by ServerID,
' so ServerID must be set before calling them. GetTNBlock opens its own connection from a string
' and takes the local or remote choice as an argument.
Option Explicit On

Imports System.Text

Public Class cServerHDT
    Private mobjLog As Logger
    Private mstrServerName As String
    Private mintServerID As Integer
    Private mstrMachineName As String
    Private mstrUploadDir As String
    Private mflgIsDefault As Boolean
    Private mstrIPAddress As String
    Private mstrFTPUserName As String
    Private mstrFTPPassword As String
    Private mstrSQLUserID As String
    Private mstrSQLPassword As String
    ''' <summary>
    ''' Used only by Load and set only by the second constructor.
    ''' </summary>
    Private mobjDBConn As SqlClient.SqlConnection
    Private mflgFaxCertEquipped As Boolean
    Private mobjDestCodes As cDestCodes
    ''' <summary>
    ''' Replaced with a new, empty list at the start of each LoadTeamList call, so teams from an
    ''' earlier call are discarded.
    ''' </summary>
    Private mobjTeams As cTeamList
    ''' <summary>
    ''' True selects direct access and False selects linked-server access by ServerID, for
    ''' LoadDestinationCodes, LoadTeamList and ResolveFaxCertStatus. GetTNBlock takes its own flag
    ''' instead.
    ''' </summary>
    Private mflgRunAsLocal As Boolean

    ''' <summary>
    ''' Builds an instance with no connection, so Load needs the other constructor. Codes and teams
    ''' start as empty collections.
    ''' </summary>
    Public Sub New(pRunAsLocal As Boolean, pLog As Logger)

        mstrServerName = ""
        mintServerID = 0
        mstrMachineName = ""
        mstrUploadDir = ""
        mflgIsDefault = False
        mstrIPAddress = ""
        mstrFTPUserName = ""
        mstrFTPPassword = ""
        mstrSQLUserID = ""
        mstrSQLPassword = ""
        mflgFaxCertEquipped = False
        mflgRunAsLocal = False

        mobjLog = pLog
        mflgRunAsLocal = pRunAsLocal
        mobjDestCodes = New cDestCodes
        mobjTeams = New cTeamList
    End Sub

    ''' <summary>
    ''' Stores pConn for Load without opening it, so the caller must open it first.
    ''' </summary>
    Public Sub New(ByRef pConn As SqlClient.SqlConnection, ByRef pLog As Logger, ByVal pRunAsLocal As Boolean)
        mstrServerName = ""
        mintServerID = 0
        mstrMachineName = ""
        mstrUploadDir = ""
        mflgIsDefault = False
        mstrIPAddress = ""
        mstrFTPUserName = ""
        mstrFTPPassword = ""
        mstrSQLUserID = ""
        mstrSQLPassword = ""
        mflgFaxCertEquipped = False
        mflgRunAsLocal = False

        mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
        mobjLog = pLog
        mobjDestCodes = New cDestCodes
        mobjTeams = New cTeamList
    End Sub

    Public Property ServerName() As String
        Get
            Return mstrServerName
        End Get
        Set(ByVal Value As String)
            mstrServerName = Value
        End Set
    End Property

    Public Property ServerID() As Integer
        Get
            Return mintServerID
        End Get
        Set(ByVal Value As Integer)
            mintServerID = Value
        End Set
    End Property

    Public Property MachineName() As String
        Get
            Return mstrMachineName
        End Get
        Set(ByVal Value As String)
            mstrMachineName = Value
        End Set
    End Property

    Public Property UploadDir() As String
        Get
            Return mstrUploadDir
        End Get
        Set(ByVal Value As String)
            mstrUploadDir = Value
        End Set
    End Property

    Public Property IsDefault() As Boolean
        Get
            Return mflgIsDefault
        End Get
        Set(ByVal Value As Boolean)
            mflgIsDefault = Value
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            Return mstrIPAddress
        End Get
        Set(ByVal Value As String)
            mstrIPAddress = Value
        End Set
    End Property

    Public Property FTPUserName() As String
        Get
            Return mstrFTPUserName
        End Get
        Set(ByVal Value As String)
            mstrFTPUserName = Value
        End Set
    End Property

    Public Property FTPPassword() As String
        Get
            Return mstrFTPPassword
        End Get
        Set(ByVal Value As String)
            mstrFTPPassword = Value
        End Set
    End Property

    Public Property SQLUserID() As String
        Get
            Return mstrSQLUserID
        End Get
        Set(ByVal Value As String)
            mstrSQLUserID = Value
        End Set
    End Property

    Public Property SQLPassword() As String
        Get
            Return mstrSQLPassword
        End Get
        Set(ByVal Value As String)
            mstrSQLPassword = Value
        End Set
    End Property

    Public Property FaxCertEquipped() As Boolean
        Get
            Return mflgFaxCertEquipped
        End Get
        Set(ByVal value As Boolean)
            mflgFaxCertEquipped = value
        End Set
    End Property

    Public Property DestinationCodes() As cDestCodes
        Get
            Return mobjDestCodes
        End Get
        Set(ByVal value As cDestCodes)
            mobjDestCodes = value
        End Set
    End Property

    Public Property TeamList() As cTeamList
        Get
            Return mobjTeams
        End Get
        Set(ByVal value As cTeamList)
            mobjTeams = value
        End Set
    End Property

    Public Function Load(ByVal pServerID As Integer) As Boolean
        Dim flgResult As Boolean = False
        Dim strSQL As String = ""
        Dim objParam As System.Data.SqlClient.SqlParameter
        Dim objCmd As SqlClient.SqlCommand
        Dim objReader As SqlClient.SqlDataReader = Nothing

        Try
            strSQL = "SK_ServerListForUser"
            objCmd = New SqlClient.SqlCommand(strSQL, mobjDBConn)
            objCmd.CommandType = CommandType.StoredProcedure
            objParam = objCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 10)
            objParam.Value = ""
            objParam = objCmd.Parameters.Add("@DefaultServerID", SqlDbType.Int)
            objParam.Value = 0
            objParam = objCmd.Parameters.Add("@ServerID", SqlDbType.Int)
            objParam.Value = pServerID

            objReader = objCmd.ExecuteReader

            ' Later rows are ignored. A DBNull column concatenated with an empty string becomes an
            ' empty string, and ServerID comes from the argument rather than the row.
            If objReader.Read Then
                FTPPassword = objReader("FTPPassword") & ""
                FTPUserName = objReader("FTPUserName") & ""
                IPAddress = objReader("IPAddress") & ""
                MachineName = objReader("MachineName") & ""
                ServerID = pServerID
                ServerName = objReader("ServerName") & ""
                SQLUserID = objReader("SQLUserID") & ""
                SQLPassword = objReader("SQLPassword") & ""
                flgResult = True
            Else
                flgResult = False
            End If


        Catch objEx As Exception
            flgResult = False
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(objEx, Nothing)
        End Try
        ' Called on every path; objReader is still Nothing if the failure came before
        ' ExecuteReader.
        Utilities.CloseDataReader(objReader)
        Return flgResult

    End Function


    ''' <summary>
    ''' Rebuilds DestinationCodes from FC_SpeedDialsMaster over pConn and returns True after reading
    ''' every row. If anything throws, it returns False and logs the SQL text; codes added before
    ''' the error remain.
    ''' </summary>
    Public Function LoadDestinationCodes(ByVal pConn As SqlClient.SqlConnection) As Boolean
        Dim objSB As New System.Text.StringBuilder(200)
        Dim objCmd As System.Data.SqlClient.SqlCommand
        Dim objReader As System.Data.SqlClient.SqlDataReader = Nothing
        Dim strSQL As String
        Dim intDestCode As Integer = 0
        Dim strDescription As String = ""
        Dim flgResult As Boolean = False

        mobjDestCodes = New cDestCodes

        If mflgRunAsLocal Then
            objSB.Append("SELECT DialID, Description FROM voicert.dbo.FC_SpeedDialsMaster order by DialID")
        Else
            ' With ServerID 12, the remote statement reads FROM openquery(SERVER12,'SELECT DialID,
            ' Description FROM voicert.dbo.FC_SpeedDialsMaster order by DialID').
            objSB.Append("SELECT DialID, Description FROM openquery(SERVER")
            objSB.Append(mintServerID.ToString)
            objSB.Append(",'SELECT DialID, Description FROM voicert.dbo.FC_SpeedDialsMaster order by DialID')")
        End If

        strSQL = objSB.ToString

        Try
            objCmd = New SqlClient.SqlCommand(strSQL, pConn)
            objReader = objCmd.ExecuteReader
            Do While objReader.Read
                ' A null or non-numeric DialID makes CInt throw and ends loading with False.
                intDestCode = CInt(objReader("DialID"))
                strDescription = objReader("Description") & ""
                mobjDestCodes.Add(intDestCode, strDescription)
            Loop
            flgResult = True
        Catch objEx As Exception
            flgResult = False
            If Not mobjLog Is Nothing Then
                Dim objParams As New LoggerFieldValues
                objParams.Add("SQL", strSQL)
                mobjLog.WriteEntry(objEx, objParams)
            End If
        End Try
        Utilities.CloseDataReader(objReader)
        Return flgResult

    End Function

    ''' <summary>
    ''' Rebuilds TeamList from the rows TeamListForUser returns for pRHAID over pConn, tagging each
    ''' team with this server's ServerID, and returns True once all rows are read. On an error it
    ''' returns False and logs the procedure name. Teams added before the error stay in the new
    ''' list.
    ''' </summary>
    Public Function LoadTeamList(ByVal pConn As SqlClient.SqlConnection, ByVal pRHAID As String) As Boolean
        Dim flgResult As Boolean = False
        Dim strSQL As String = ""
        Dim objParam As System.Data.SqlClient.SqlParameter
        Dim objCmd As SqlClient.SqlCommand
        Dim objReader As SqlClient.SqlDataReader = Nothing
        Dim strDefTeam As String = ""
        Dim intFaxOptions As Integer = 0
        Dim sb As New System.Text.StringBuilder(200)
        Dim strTeam As String = ""
        Dim strDescription As String = ""
        Dim strHospitalName As String = ""
        Dim strDepartmentName As String = ""
        Dim flgFaxOpt As Boolean = False
        Dim flgDefTeam As Boolean = False

        mobjTeams = New cTeamList

        ' Local mode calls the procedure directly. Otherwise, with ServerID 12, the name becomes
        ' server12.voicert.dbo.TeamListForUser.
        If mflgRunAsLocal Then
            strSQL = "voicert.dbo.TeamListForUser"
        Else
            sb.Append("server")
            sb.Append(Me.ServerID.ToString)
            sb.Append(".voicert.dbo.TeamListForUser")
            strSQL = sb.ToString
        End If

        Try
            objCmd = New SqlClient.SqlCommand(strSQL, pConn)
            objCmd.CommandType = CommandType.StoredProcedure
            objParam = objCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 11)
            objParam.Value = pRHAID
            objParam = objCmd.Parameters.Add("@TWSGApp", SqlDbType.Char, 2)
            objParam.Value = "SK"

            objReader = objCmd.ExecuteReader

            Do While objReader.Read
                strTeam = objReader("Team") & ""
                ' Team and DefaultTeam are both trimmed before comparison, so padding does not
                ' stop a match: Team "A1  " with DefaultTeam "A1" is marked default. A row where
                ' both are null or empty is also marked default.
                strTeam = strTeam.Trim
                strDescription = objReader("Description") & ""
                strHospitalName = objReader("HospitalName") & ""
                strDepartmentName = objReader("DepartmentName") & ""
                ' Any FaxOptions value above zero sets the fax option. A null value makes CInt
                ' throw and ends loading with False.
                intFaxOptions = CInt(objReader("FaxOptions"))
                flgFaxOpt = intFaxOptions > 0
                strDefTeam = objReader("DefaultTeam") & ""
                strDefTeam = strDefTeam.Trim
                flgDefTeam = strDefTeam = strTeam
                mobjTeams.Add(strTeam, strDescription, strHospitalName, strDepartmentName, mintServerID, flgFaxOpt, flgDefTeam)
            Loop

            flgResult = True


        Catch objEx As Exception
            flgResult = False
            If Not mobjLog Is Nothing Then
                Dim objParams As New LoggerFieldValues
                objParams.Add("SQL", strSQL)
                mobjLog.WriteEntry(objEx, objParams)
            End If

        End Try
        Utilities.CloseDataReader(objReader)
        Return flgResult

    End Function
    ''' <summary>
    ''' Sets FaxCertEquipped to True when LineAssignment has a row with ProgramCode FX. If it has
    ''' none, it checks LineDNIS for an FX row instead. The flag ends False only when neither query
    ''' returns a row, and row contents are never read.
    ''' </summary>
    Public Sub ResolveFaxCertStatus(ByVal pConn As SqlClient.SqlConnection)
        Dim objSB As New System.Text.StringBuilder(200)
        Dim objSB2 As New System.Text.StringBuilder(200)
        Dim strSQL As String = ""
        Dim strSQL2 As String = ""

        If mflgRunAsLocal Then
            objSB.Append("SELECT BegLineNo FROM voicert.dbo.LineAssignment where ProgramCode = 'FX'")
            objSB2.Append("SELECT DNIS FROM voicert.dbo.LineDNIS where ProgramCode = 'FX'")
        Else
            objSB.Append("SELECT BegLineNo FROM openquery(SERVER")
            objSB.Append(mintServerID.ToString)
            ' The quotes around FX are doubled because each inner query is a string literal inside
            ' OPENQUERY.
            objSB.Append(",'SELECT BegLineNo FROM voicert.dbo.LineAssignment where ProgramCode = ''FX''')")
            objSB2.Append("SELECT DNIS FROM openquery(SERVER")
            objSB2.Append(mintServerID.ToString)
            objSB2.Append(",'SELECT DNIS FROM voicert.dbo.LineDNIS where ProgramCode = ''FX''')")
        End If
        strSQL = objSB.ToString
        strSQL2 = objSB2.ToString

        Dim objCmd As SqlClient.SqlCommand
        Dim objReader As SqlClient.SqlDataReader = Nothing

        Try
            objCmd = New SqlClient.SqlCommand(strSQL, pConn)
            objReader = objCmd.ExecuteReader
            If objReader.Read Then
                mflgFaxCertEquipped = True
            Else
                mflgFaxCertEquipped = False
            End If
        Catch objEx As Exception
            mflgFaxCertEquipped = False
            If Not mobjLog Is Nothing Then
                Dim objParams As New LoggerFieldValues
                objParams.Add("SQL", strSQL)
                mobjLog.WriteEntry(objEx, objParams)
            End If
        End Try
        ' The first reader must be closed before the second query, because a SqlClient connection
        ' normally allows only one open data reader at a time.
        Utilities.CloseDataReader(objReader)

        ' The fallback also runs when the first query threw, since the Catch left the flag False.
        If mflgFaxCertEquipped = False Then
            Try
                objCmd = New SqlClient.SqlCommand(strSQL2, pConn)
                objReader = objCmd.ExecuteReader
                If objReader.Read Then
                    mflgFaxCertEquipped = True
                Else
                    mflgFaxCertEquipped = False
                End If
            Catch objEx As Exception
                mflgFaxCertEquipped = False
                If Not mobjLog Is Nothing Then
                    Dim objParams As New LoggerFieldValues
                    objParams.Add("SQL", strSQL2)
                    mobjLog.WriteEntry(objEx, objParams)
                End If
            End Try
        End If
        ' Closes the LineDNIS reader when the fallback ran; otherwise objReader still refers to
        ' the first reader.
        Utilities.CloseDataReader(objReader)

    End Sub

    ''' <summary>
    ''' Opens its own connection from pDBConnStr, calls GetTrackNoBlock with pRHAID and pBlockSize,
    ''' and returns the positive TrackNo values joined by commas, closing the connection afterwards.
    ''' An unopenable connection, a query error, or a result with no positive values all give an
    ''' empty string.
    ''' </summary>
    Public Function GetTNBlock(ByVal pRHAID As String, ByVal pBlockSize As Integer, ByVal pDBConnStr As String, ByVal pRunAsLocal As Boolean) As String
        Dim strSQL As String = ""
        Dim sb As New System.Text.StringBuilder(100)
        Dim objConn As System.Data.SqlClient.SqlConnection = Nothing
        Dim objCmd As System.Data.SqlClient.SqlCommand
        Dim objParam As System.Data.SqlClient.SqlParameter
        Dim objReader As System.Data.SqlClient.SqlDataReader = Nothing
        Dim strTrackNoList As String = ""
        Dim intTrackNo As Integer = 0
        Dim flgConnected As Boolean
        Dim intTrackNoCount As Integer = 0

        Try
            objConn = New System.Data.SqlClient.SqlConnection(pDBConnStr)
            objConn.Open()
            If objConn.State = ConnectionState.Open Then
                flgConnected = True
            Else
                flgConnected = False
            End If
        Catch objEx As Exception
            flgConnected = False
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(objEx, Nothing)
        End Try

        ' Uses the pRunAsLocal argument, not the constructor flag. Remote mode with ServerID 12
        ' calls server12.voicert.dbo.GetTrackNoBlock.
        If pRunAsLocal Then
            strSQL = "voicert.dbo.GetTrackNoBlock"
        Else
            sb.Append("server")
            sb.Append(Me.ServerID.ToString)
            sb.Append(".voicert.dbo.GetTrackNoBlock")
            strSQL = sb.ToString
        End If

        If flgConnected Then
            Try
                objCmd = New System.Data.SqlClient.SqlCommand(strSQL, objConn)
                objCmd.CommandType = CommandType.StoredProcedure
                objParam = objCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 11)
                objParam.Value = pRHAID
                objParam = objCmd.Parameters.Add("@BlockSize", SqlDbType.Int)
                objParam.Value = pBlockSize
                objReader = objCmd.ExecuteReader
                ' Replaced so that the remote procedure name left in sb does not become the start
                ' of the list.
                sb = New System.Text.StringBuilder(400)
                Do While objReader.Read
                    intTrackNo = CInt(objReader("TrackNo"))
                    ' Values of zero or less are dropped. The counter adds a comma before each
                    ' kept value after the first, so TrackNo rows 5, 0, 9 give 5,9.
                    If intTrackNo > 0 Then
                        intTrackNoCount += 1
                        If intTrackNoCount > 1 Then
                            sb.Append(",")
                        End If
                        sb.Append(intTrackNo.ToString)
                    End If
                Loop
                strTrackNoList = sb.ToString
            Catch objEx As Exception
                ' Rows read before the error are discarded rather than returned as a partial list.
                strTrackNoList = ""
                If Not mobjLog Is Nothing Then
                    Dim objParams As New LoggerFieldValues
                    objParams.Add("SQL", strSQL)
                    mobjLog.WriteEntry(objEx, objParams)
                End If
            End Try
            Utilities.CloseDataReader(objReader)
            ' Only a connection that opened successfully is closed here.
            objConn.Close()
        End If

        Return strTrackNoList

    End Function
End Class
