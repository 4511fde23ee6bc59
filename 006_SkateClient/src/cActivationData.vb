''' <summary>
''' Carries the outcome of an activation attempt: flags for whether it activated, whether data came
''' back, whether the user cancelled and whether home mode applies, plus strings for user data, a
''' message, the RHAID and a password. Each property only reads or writes its backing field with no
''' checks. A new instance starts with every flag False and every string empty.
''' </summary>
Public Class cActivationData
	
	Private mflgActivated As Boolean = False
	Private mflgGotData As Boolean = False
	
	Private mstrUserData As String = ""
	Private mstrMessage As String = ""
	Private mstrRHAID As String = ""
	Private mstrPWD As String = ""
	Private mflgHomeMode As Boolean = False
	Private mflgCancelled As Boolean = False
	
	Public Property Activated() As Boolean
		Get
			Return mflgActivated
		End Get
		Set(ByVal value As Boolean)
			mflgActivated = value
		End Set
	End Property
	
	Public Property GotData() As Boolean
		Get
			Return mflgGotData
		End Get
		Set(ByVal value As Boolean)
			mflgGotData = value
		End Set
	End Property
	

	Public Property UserData() As String
		Get
			Return mstrUserData
		End Get
		Set(ByVal value As String)
			mstrUserData = value
		End Set
	End Property
	
	Public Property Message() As String
		Get
			Return mstrMessage
		End Get
		Set(ByVal value As String)
			mstrMessage = value
		End Set
	End Property
	
	Public Property RHAID() As String
		Get
			Return mstrRHAID
		End Get
		Set(ByVal value As String)
			mstrRHAID = value
		End Set
	End Property
	
	Public Property Password() As String
		Get
			Return mstrPWD
		End Get
		Set(ByVal value As String)
			mstrPWD = value
		End Set
	End Property
	
	Public Property HomeMode() As Boolean
		Get
			Return mflgHomeMode
		End Get
		Set(ByVal value As Boolean)
			mflgHomeMode = value
		End Set
	End Property
	
	Public Property Cancelled() As Boolean
		Get
			Return mflgCancelled
		End Get
		Set(ByVal value As Boolean)
			mflgCancelled = value
		End Set
	End Property
	
End Class
