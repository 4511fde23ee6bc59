' Holds the connection and login details for one server, along with the destination codes and fax
' flag read from it, and fills them through database queries. Load reads the detail properties
' through a stored procedure on the connection given to the constructor. LoadDestinationCodes and
' ResolveFaxCertStatus use a connection passed in by the caller. For those two, the run-as-local
' flag set at construction chooses between querying the voicert tables directly and going through
' OPENQUERY to a linked server named SERVER plus ServerID, so ServerID must be set first, either
' by Load or by the caller. GetTNBlock opens its own connection from a string and takes the local
' or remote choice as an argument.
Option Explicit On

Imports System.Text

Public Class cServer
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
    ''' Used only by Load and set only by the second constructor, so Load needs an instance built
    ''' that way.
    ''' </summary>
    Private mobjDBConn As SqlClient.SqlConnection
    Private mflgFaxCertEquipped As Boolean
    ''' <summary>
    ''' Replaced with a new, empty collection at the start of each LoadDestinationCodes call, which
    ''' discards codes from an earlier call.
    ''' </summary>
    Private mobjDestCodes As cDestCodes
    ''' <summary>
    ''' True means direct table access and False means linked-server access by ServerID, for
    ''' LoadDestinationCodes and ResolveFaxCertStatus. GetTNBlock ignores this flag and uses its own
    ''' argument.
    ''' </summary>
    Private mflgRunAsLocal As Boolean

    ''' <summary>
    ''' Builds an instance with no database connection, as cServerList.Add does before setting the
    ''' properties itself. The destination codes start as an empty collection.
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
    End Sub

    ''' <summary>
    ''' Stores pConn for Load without opening it, so the caller must open it before Load runs.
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

    ''' <summary>
    ''' Fills the login and name properties from the first row that SK_ServerListForUser returns for
    ''' pServerID, then returns True. It returns False when no row comes back or the call throws.
    ''' UploadDir, IsDefault and FaxCertEquipped are not read here, so they keep whatever values
    ''' they had.
    ''' </summary>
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
            ' Fixed values go to @RHA_ID and @DefaultServerID; only @ServerID follows the
            ' argument.
            objParam = objCmd.Parameters.Add("@RHA_ID", SqlDbType.VarChar, 10)
            objParam.Value = ""
            objParam = objCmd.Parameters.Add("@DefaultServerID", SqlDbType.Int)
            objParam.Value = 0
            objParam = objCmd.Parameters.Add("@ServerID", SqlDbType.Int)
            objParam.Value = pServerID

            objReader = objCmd.ExecuteReader

            ' Only the first row is used. Concatenating an empty string turns a DBNull column into
            ' an empty string, so a missing value does not throw.
            If objReader.Read Then
                FTPPassword = objReader("FTPPassword") & ""
                FTPUserName = objReader("FTPUserName") & ""
                IPAddress = objReader("IPAddress") & ""
                MachineName = objReader("MachineName") & ""
                ' ServerID is taken from the argument, not from the row.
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
            ' Logged without extra fields; the caller sees only the False result.
            If Not mobjLog Is Nothing Then mobjLog.WriteEntry(objEx, Nothing)
        End Try
        ' Called on both the success and failure paths. If the failure came before ExecuteReader,
        ' objReader is still Nothing here.
        Utilities.CloseDataReader(objReader)
        Return flgResult

    End Function

    ''' <summary>
    ''' Rebuilds DestinationCodes from the FC_SpeedDialsMaster rows on pConn and returns True once
    ''' every row is read. On an error it returns False and logs the SQL text. Any codes added
    ''' before the error stay in the new collection.
    ''' </summary>
    Public Function LoadDestinationCodes(ByVal pConn As SqlClient.SqlConnection) As Boolean
        Dim objSB As New System.Text.StringBuilder(200)
        Dim objCmd As System.Data.SqlClient.SqlCommand
        Dim objReader As System.Data.SqlClient.SqlDataReader = Nothing
        Dim strSQL As String
        Dim intDestCode As Integer = 0
        Dim strDescription As String = ""
        Dim flgResult As Boolean = False

        ' Reset before the query runs, so a failed call leaves an empty or partly filled
        ' collection rather than the previous one.
        mobjDestCodes = New cDestCodes

        If mflgRunAsLocal Then
            objSB.Append("SELECT DialID, Description FROM voicert.dbo.FC_SpeedDialsMaster order by DialID")
        Else
            ' In remote form with ServerID 7, the statement reads FROM openquery(SERVER7,'SELECT
            ' DialID, Description FROM voicert.dbo.FC_SpeedDialsMaster order by DialID'), so the
            ' inner query runs on the linked server.
            objSB.Append("SELECT DialID, Description FROM openquery(SERVER")
            objSB.Append(mintServerID.ToString)
            objSB.Append(",'SELECT DialID, Description FROM voicert.dbo.FC_SpeedDialsMaster order by DialID')")
        End If

        strSQL = objSB.ToString

        Try
            objCmd = New SqlClient.SqlCommand(strSQL, pConn)
            objReader = objCmd.ExecuteReader
            Do While objReader.Read
                ' CInt throws on a null or non-numeric DialID, which ends loading in the Catch
                ' with False.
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
    ''' Sets FaxCertEquipped to True when LineAssignment has at least one row whose Program is fax.
    ''' It sets False when there is no such row or the query fails. The BegLineNo values themselves
    ''' are never read.
    ''' </summary>
    Public Sub ResolveFaxCertStatus(ByVal pConn As SqlClient.SqlConnection)
        Dim objSB As New System.Text.StringBuilder(200)
        Dim strSQL As String = ""

        If mflgRunAsLocal Then
            objSB.Append("SELECT BegLineNo FROM voicert.dbo.LineAssignment where Program = 'fax'")
        Else
            objSB.Append("SELECT BegLineNo FROM openquery(SERVER")
            objSB.Append(mintServerID.ToString)
            ' The quotes around fax are doubled because the inner query is a string literal inside
            ' OPENQUERY, so the linked server receives Program = 'fax'.
            objSB.Append(",'SELECT BegLineNo FROM voicert.dbo.LineAssignment where Program = ''fax''')")
        End If
        strSQL = objSB.ToString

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
            ' A failure counts as not equipped, so the flag is not left at a value from an earlier
            ' call.
            mflgFaxCertEquipped = False
            If Not mobjLog Is Nothing Then
                Dim objParams As New LoggerFieldValues
                objParams.Add("SQL", strSQL)
                mobjLog.WriteEntry(objEx, objParams)
            End If
        End Try
        Utilities.CloseDataReader(objReader)

    End Sub

    ''' <summary>
    ''' Opens its own connection from pDBConnStr and calls GetTrackNoBlock with pRHAID and
    ''' pBlockSize. It returns the positive TrackNo values as one comma-separated string and closes
    ''' the connection itself. An unopenable connection, a query error, or a result with no positive
    ''' numbers all give an empty string.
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

        ' Uses the pRunAsLocal argument, not the constructor flag. In remote mode with ServerID 7,
        ' the four-part name becomes server7.voicert.dbo.GetTrackNoBlock.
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
                ' A fresh builder is needed because, in remote mode, sb still holds the procedure
                ' name, and the list would otherwise start with it.
                sb = New System.Text.StringBuilder(400)
                Do While objReader.Read
                    intTrackNo = CInt(objReader("TrackNo"))
                    ' Zero and negative values are skipped and not counted. The counter puts a
                    ' comma before every kept number except the first, so rows 0, 15, 16 give
                    ' 15,16.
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
                ' Rows read before the error are dropped, so no partial list is returned.
                strTrackNoList = ""
                If Not mobjLog Is Nothing Then
                    Dim objParams As New LoggerFieldValues
                    objParams.Add("SQL", strSQL)
                    mobjLog.WriteEntry(objEx, objParams)
                End If
            End Try
            Utilities.CloseDataReader(objReader)
            ' Runs only when the connection opened. This connection belongs to this call, unlike
            ' those the other methods receive.
            objConn.Close()
        End If

        Return strTrackNoList

    End Function
End Class
