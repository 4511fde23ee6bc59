' Stores cTeam objects in an array that either starts pre-sized with blank teams or grows by one
' on each Add, and hands them out by position.
Option Explicit On
Public Class cTeamList
    Private maTeams() As cTeam

    ''' <summary>
    ''' Leaves the array Nothing, so Count reports 0 until the first Add.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal pCapacity As Integer)
        Dim x As Integer

        ' For pCapacity 3 this makes indices 0 to 2, each a new empty cTeam; for 0 the upper bound
        ' is -1, giving an empty array. A later Add appends after these slots instead of filling
        ' them.
        ReDim maTeams(pCapacity - 1)
        For x = 0 To pCapacity - 1
            maTeams(x) = New cTeam
        Next
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Dim intRV As Integer
            Try
                intRV = maTeams.Length
            Catch ex As Exception
                intRV = 0
            End Try
            Return intRV
        End Get
    End Property
    Public Function Item(ByVal Index As Integer) As cTeam
        Dim pRV As cTeam
        Try
            ' An index outside 0 to Count - 1, or any index before the array exists, lands in the
            ' Catch and yields Nothing.
            pRV = maTeams(Index)
        Catch ex As Exception
            pRV = Nothing
        End Try
        Return pRV
    End Function
    Public Function Add(ByVal pTeamID As String, ByVal pDesc As String, _
                        ByVal pHospital As String, ByVal pDept As String, _
                        ByVal pServerID As Integer, ByVal pFaxEquipped As Boolean, _
                        ByVal pIsDefault As Boolean) As cTeam
        Dim idx = Count
        Dim pteam = New cTeam
        pteam.TeamID = pTeamID
        pteam.Description = pDesc
        pteam.Hospital = pHospital
        pteam.Department = pDept
        pteam.ServerID = pServerID
        pteam.FaxCertEquipped = pFaxEquipped
        pteam.IsDefault = pIsDefault

        ReDim Preserve maTeams(idx)
        maTeams(idx) = pteam
        Return pteam
    End Function
    Public Sub Load()

    End Sub
End Class
