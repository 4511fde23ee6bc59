''' <summary>
''' Keeps an in-memory, insertion-ordered list of cServerHDT objects, and cServerListRP8 below does
''' the same for cServerRP8. Add builds each server from the run-as-local flag and logger given to
''' the constructor, then appends it by growing the array one slot. Count, Item and ItemByID read
''' that array. They return 0 or Nothing instead of throwing when the list is empty, an index is out
''' of range, or no ID matches.
''' </summary>
Public Class cServerListHDT
	Private maServers() As cServerHDT
	Private mobjDBConn As System.Data.SqlClient.SqlConnection
	Private mflgRunAsLocal As Boolean = False
    Private mobjLog As Logger

	'New constructor for passing log object
    Public Sub New(ByRef pConn As System.Data.SqlClient.SqlConnection, ByVal pRunAsLocal As Boolean, ByVal pLog As Logger)
        mobjLog = pLog
        mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
    End Sub
    'End of New Constructor

    Public ReadOnly Property Count As Integer
        Get
            ' maServers stays Nothing until the first Add, so Length throws and the Catch turns
            ' that into 0.
            Dim lintReturn As Integer
            Try
                lintReturn = maServers.Length
            Catch
                lintReturn = 0
            End Try
            Return lintReturn
        End Get
    End Property
    Public Function Item(ByVal Index As Integer) As cServerHDT
        Dim lobjReturn As cServerHDT
        Try
            ' An index outside 0 to Count-1 throws, and the Catch hands the caller Nothing
            ' instead.
            lobjReturn = maServers(Index)
        Catch
            lobjReturn = Nothing
        End Try
        Return lobjReturn
    End Function
    Public Function ItemByID(ByVal pServerID As Integer) As cServerHDT
        Dim lobjReturn As cServerHDT
        Dim lintCount As Integer = 0
        Dim lintCounter As Integer = 0
        Try
            lintCount = Count
            If lintCount = 0 Then Return Nothing

            ' Linear scan that stops at the first match. Add accepts repeated IDs, so a later
            ' server with the same ID is never returned here. When nothing matches, lobjReturn is
            ' left as Nothing.
            For lintCounter = 0 To lintCount - 1
                If maServers(lintCounter).ServerID = pServerID Then
                    lobjReturn = maServers(lintCounter)
                    Exit For
                End If
            Next
        Catch
            Return Nothing
        End Try

        Return lobjReturn
    End Function

    Public Function Add(ByVal pServerID As Integer, ByVal pServerName As String, ByVal pMachineName As String, ByVal pIsDefault As Boolean) As cServerHDT
        Dim lintIndex As Integer = Count
        Dim lobjNew As cServerHDT

        ' The new server gets the list's run-as-local flag and logger, so every server in one list
        ' shares them.
        lobjNew = New cServerHDT(mflgRunAsLocal, mobjLog)
        lobjNew.IsDefault = pIsDefault
        lobjNew.MachineName = pMachineName
        lobjNew.ServerID = pServerID
        lobjNew.ServerName = pServerName

        ' On an empty list Count is 0, so ReDim Preserve maServers(0) makes one slot at index 0.
        ' The next call sees Count 1 and makes two slots, keeping the first.
        ReDim Preserve maServers(lintIndex)
        maServers(lintIndex) = lobjNew

        Return lobjNew
    End Function
End Class
Public Class cServerListRP8

        Private maServers() As cServerRP8
        Private mobjDBConn As System.Data.SqlClient.SqlConnection
        Private mflgRunAsLocal As Boolean = False
        Private mobjLog As Logger


        ''' <summary>
        ''' No logger is set here, so mobjLog stays Nothing and servers created by Add receive
        ''' Nothing as their logger.
        ''' </summary>
        Public Sub New(ByRef pConn As System.Data.SqlClient.SqlConnection, ByVal pRunAsLocal As Boolean)
            mflgRunAsLocal = pRunAsLocal
            mobjDBConn = pConn
        End Sub

        Public Sub New(ByRef pConn As System.Data.SqlClient.SqlConnection, ByVal pRunAsLocal As Boolean, ByVal pLog As Logger)
            mobjLog = pLog
            mflgRunAsLocal = pRunAsLocal
            mobjDBConn = pConn
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Dim lintReturn As Integer
                Try
                    ' As in the HDT list, a list with no Add yet reports 0 through the Catch.
                    lintReturn = maServers.Length
                Catch
                    lintReturn = 0
                End Try
                Return lintReturn
            End Get
        End Property
        Public Function Item(ByVal Index As Integer) As cServerRP8
            Dim lobjReturn As cServerRP8
            Try
                lobjReturn = maServers(Index)
            Catch
                lobjReturn = Nothing
            End Try
            Return lobjReturn
        End Function
        Public Function ItemByID(ByVal pServerID As Integer) As cServerRP8
            Dim lobjReturn As cServerRP8
            Dim lintCount As Integer = 0
            Dim lintCounter As Integer = 0
            Try
                lintCount = Count
                If lintCount = 0 Then Return Nothing

                For lintCounter = 0 To lintCount - 1
                    ' First match wins, and Nothing comes back when no server has this ID.
                    If maServers(lintCounter).ServerID = pServerID Then
                        lobjReturn = maServers(lintCounter)
                        Exit For
                    End If
                Next
            Catch
                Return Nothing
            End Try

            Return lobjReturn
        End Function

        Public Function Add(ByVal pServerID As Integer, ByVal pServerName As String, ByVal pMachineName As String, ByVal pIsDefault As Boolean) As cServerRP8
            Dim lintIndex As Integer = Count
            Dim lobjNew As cServerRP8

            lobjNew = New cServerRP8(mflgRunAsLocal, mobjLog)
            lobjNew.IsDefault = pIsDefault
            lobjNew.MachineName = pMachineName
            lobjNew.ServerID = pServerID
            lobjNew.ServerName = pServerName

            ' Grows by exactly one slot per call, so the new server always lands at the old Count.
            ReDim Preserve maServers(lintIndex)
            maServers(lintIndex) = lobjNew

            Return lobjNew
        End Function


    End Class
