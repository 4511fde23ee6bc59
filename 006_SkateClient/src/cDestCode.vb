''' <summary>
''' Pairs an integer destination code with its description; the parameterless constructor leaves
''' code 0 and an empty description, and both properties are plain field access.
''' </summary>
Public Class cDestCode

	Private mintCode As Integer = 0
	Private mstrDescription As String = ""

	Public Sub New()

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
