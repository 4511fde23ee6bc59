' Keeps a growing array of cServer objects, each built from a server ID, name, machine name and
' default flag. Count and Item return 0 or Nothing instead of throwing.
Option Explicit On


Public Class cServerList
    ''' <summary>
    ''' Stays Nothing until the first Add; Count and Item rely on catching the resulting exception.
    ''' </summary>
    Private maServers() As cServer
    Private mobjDBConn As SqlClient.SqlConnection
    Private mflgRunAsLocal As Boolean = False
    Private mobjLog As Logger

    Public Sub New(ByRef pConn As SqlClient.SqlConnection, ByVal pRunAsLocal As Boolean)
        mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
    End Sub

    Public Sub New(ByRef pConn As SqlClient.SqlConnection, ByVal pRunAsLocal As Boolean, ByVal pLog As Logger)
        mobjLog = pLog
        mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
    End Sub

    ''' <summary>
    ''' An empty list has no array yet, so reading Length throws and the Catch reports 0.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Dim intReturnValue As Integer

            Try
                intReturnValue = maServers.Length
            Catch objex As Exception
                intReturnValue = 0
            End Try

            Return intReturnValue
        End Get
    End Property


    ''' <summary>
    ''' Returns Nothing for an index outside 0 to Count - 1, or before any Add, because the failed
    ''' array access is caught.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As cServer
        Dim objItem As cServer

        Try
            objItem = maServers(Index)
        Catch objex As Exception
            objItem = Nothing
        End Try

        Return objItem
    End Function


    Public Function Add(ByVal pServerID As Integer, ByVal pServerName As String, ByVal pMachineName As String, ByVal pIsDefault As Boolean) As cServer

        Dim intIdx As Integer
        Dim objItem As New cServer(mflgRunAsLocal, mobjLog)

        intIdx = Count

        objItem.IsDefault = pIsDefault
        objItem.MachineName = pMachineName
        objItem.ServerID = pServerID
        objItem.ServerName = pServerName

        ' ReDim Preserve grows the array to intIdx + 1 slots and keeps earlier entries. With Count
        ' 2, ReDim (2) gives three slots and the new server goes into index 2. Duplicate IDs are
        ' not checked.
        ReDim Preserve maServers(intIdx)
        maServers(intIdx) = objItem

        Return objItem

    End Function


End Class
