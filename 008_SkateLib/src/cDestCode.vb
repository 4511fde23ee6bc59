''' <summary>
''' Holds one destination code and its description. cDestCodes.Add fills both through the
''' two-argument constructor. Its capacity constructor uses the empty one, which leaves the defaults
''' of 0 and an empty string.
''' </summary>
Public Class cDestCode
    Inherits Object
    Private mintCode As Integer = 0
    Private mstrDescription As String = ""

    Public Sub New()
        ' The default action when calling new - no capacity value present
    End Sub
    Public Sub New(ByVal pCode As Integer, ByVal pDescription As String)
        mintCode = pCode
        mstrDescription = pDescription
    End Sub
    Public Property DestinationCode() As Integer
        Get
            Return mintCode
        End Get
        Set(ByVal Value As Integer)
            mintCode = Value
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

End Class
