' Holds the settings of one team a user belongs to: its ID, description, hospital, department, the
' numeric ID of its server, and flags for fax-cert equipment and for being the active team. It has
' no logic of its own; cTeamList.Add sets all seven properties in one call.
Option Explicit On
Public Class cTeam
    Private mstrTeamID As String = ""
    Private mstrDescription As String = ""
    Private mstrHospital As String = ""
    Private mstrDepartment As String = ""
    ''' <summary>
    ''' Zero until set; nothing here checks it against any server list.
    ''' </summary>
    Private mintServerID As Integer = 0
    Private mflgFaxCertEquipped As Boolean = False
    Private mflgIsDefault As Boolean = False                            ' represents whether this team is the Active team among a user's teams

    ''' <summary>
    ''' TeamID is not checked for uniqueness or emptiness, so two teams may share an ID.
    ''' </summary>
    Public Property TeamID() As String
        Get
            Return mstrTeamID
        End Get
        Set(ByVal Value As String)
            mstrTeamID = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property
    Public Property Hospital() As String
        Get
            Return mstrHospital
        End Get
        Set(ByVal Value As String)
            mstrHospital = Value
        End Set
    End Property
    Public Property Department() As String
        Get
            Return mstrDepartment
        End Get
        Set(ByVal Value As String)
            mstrDepartment = Value
        End Set
    End Property
    Public Property ServerID As Integer
        Get
            Return mintServerID
        End Get
        Set(ByVal Value As Integer)
            mintServerID = Value
        End Set
    End Property
    ''' <summary>
    ''' True if faxcert is equipped.  False otherwise
    ''' </summary>
    Public Property FaxCertEquipped As Boolean
        Get
            Return mflgFaxCertEquipped
        End Get
        Set(ByVal Value As Boolean)
            mflgFaxCertEquipped = Value
        End Set
    End Property
    ''' <summary>
    ''' True if this team is the active one among all the teams
    ''' </summary>
    Public Property IsDefault As Boolean
        Get
            Return mflgIsDefault
        End Get
        Set(ByVal Value As Boolean)
            mflgIsDefault = Value
        End Set
    End Property

End Class
