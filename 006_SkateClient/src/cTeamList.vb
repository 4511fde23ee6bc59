' Keeps an ordered list of teams in an array and tracks one default team. Add builds a cTeam from
' its arguments, appends it and makes it the default when its IsDefault flag is set.
#Region "Imports"
#End Region

Public Class cTeamList

#Region "Event declarations"

#End Region

#Region "Constant declarations"

#End Region

#Region "Type declarations"

#End Region

#Region "Windows Dll function declarations"

#End Region

#Region "Module-level structure variable declarations"

#End Region

#Region "Module-level variable declarations"

    ''' <summary>
    ''' Stays Nothing until the first Add, then grows by one element per Add.
    ''' </summary>
    Private maTeams() As cTeam
    Private mobjDefaultTeam As cTeam

#End Region

#Region "Initialization and termination"

#End Region

#Region "Public Properties"

    Public ReadOnly Property Count() As Integer
        Get
            ' Reading Length on the unallocated array throws, so an empty list reports 0.
            Try
                Return maTeams.Length
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Setting this replaces whatever default Add chose, without changing any team's IsDefault
    ''' flag.
    ''' </summary>
    Public Property DefaultTeam() As cTeam
        Get
            Return mobjDefaultTeam
        End Get
        Set(ByVal Value As cTeam)
            mobjDefaultTeam = Value
        End Set
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' An index out of range, or any index before the first Add, returns Nothing instead of
    ''' throwing.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As cTeam
        Try
            Return maTeams(Index)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function Add(ByVal pTeamID As String, ByVal pDesc As String, ByVal pHospital As String, ByVal pDept As String, ByVal pServerID As Integer, ByVal pFaxEquipped As Boolean, ByVal pIsDefault As Boolean) As cTeam
        Dim intCount As Integer = Me.Count

        Dim objTeam As New cTeam
        objTeam.TeamID = pTeamID
        objTeam.Description = pDesc
        objTeam.Hospital = pHospital
        objTeam.Department = pDept
        objTeam.ServerID = pServerID
        objTeam.FaxCertEquipped = pFaxEquipped
        objTeam.IsDefault = pIsDefault

        ' With 2 teams stored, intCount is 2 and the array is resized to indexes 0 through 2,
        ' leaving the new slot 2 for this team.
        ReDim Preserve maTeams(intCount)
        maTeams(intCount) = objTeam
        ' When several teams are added with IsDefault set, the last one added becomes the default.
        If objTeam.IsDefault Then mobjDefaultTeam = objTeam
        Return objTeam
    End Function

#End Region

#Region "Friend methods"

#End Region

#Region "Private methods"

#End Region

#Region "Event handlers"

#End Region

End Class
