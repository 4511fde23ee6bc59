''' <summary>
''' Holds one fax recipient: a dial ID, a group name, a phone number and a recipient name. Each
''' field is read and written through a property that stores the value straight into it.
''' cFaxRecips.Add builds entries with the four-argument constructor. Its capacity constructor uses
''' the empty one, which leaves 0 and empty strings in place.
''' </summary>
Public Class cFaxRecip
    Private mintDialID As Integer = 0
    Private mstrGroupName As String = ""
    Private mstrPhoneNum As String = ""
    Private mstrRecipName As String = ""

    Public Sub New()
        ' The default action when calling new - no capacity value present
    End Sub
    ''' <summary>
    ''' Arguments are stored exactly as given, with no checks. A Nothing string replaces the
    ''' empty-string default.
    ''' </summary>
    Public Sub New(ByVal pDialID As Integer, ByVal pGroup As String, ByVal pPhoneNum As String, ByVal pRecipName As String)
        mintDialID = pDialID
        mstrGroupName = pGroup
        mstrPhoneNum = pPhoneNum
        mstrRecipName = pRecipName
    End Sub

    Public Property DialID() As Integer
        Get
            Return mintDialID
        End Get
        Set(ByVal Value As Integer)
            mintDialID = Value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return mstrGroupName
        End Get
        Set(ByVal Value As String)
            mstrGroupName = Value
        End Set
    End Property

    Public Property PhoneNumber() As String
        Get
            Return mstrPhoneNum
        End Get
        Set(ByVal Value As String)
            mstrPhoneNum = Value
        End Set
    End Property

    Public Property RecipientName() As String
        Get
            Return mstrRecipName
        End Get
        Set(ByVal Value As String)
            mstrRecipName = Value
        End Set
    End Property

End Class
