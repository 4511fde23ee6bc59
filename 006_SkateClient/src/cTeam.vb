''' <summary>
''' Holds the descriptive fields of one team (ID, description, hospital, department and server
''' number) along with flags for fax certification and whether it is the default team. Each property
''' simply reads or writes its backing field with no checks, so any value a caller supplies is kept
''' as given, and new instances start with empty strings, zero and False.
''' </summary>
Public Class cTeam
    Private mstrTeamID As String = ""
    Private mstrDescription As String = ""
    Private mstrHospital As String = ""
    Private mstrDepartment As String = ""
    Private mintServerID As Integer = 0
    Private mflgFaxCertEquipped As Boolean = False
    Private mflgIsDefault As Boolean = False
    Private mflgRunAsLocal As Boolean = False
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
    Public Property ServerID() As Integer
        Get
            Return mintServerID
        End Get
        Set(ByVal Value As Integer)
            mintServerID = Value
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
    Public Property IsDefault() As Boolean
        Get
            Return mflgIsDefault
        End Get
        Set(ByVal value As Boolean)
            mflgIsDefault = value
        End Set
    End Property
End Class
