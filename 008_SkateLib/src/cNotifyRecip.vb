''' <summary>
''' Holds one notification recipient (an index, ID, name and type) plus a SecGroup list, so
''' cNotifyList entries can hold nested lists. cNotifyList's capacity constructor uses the
''' index-only constructor, and its three-string Add uses the full one; both pass the array position
''' as the index and give a fresh empty SecGroup. The parameterless constructor leaves SecGroup as
''' Nothing.
''' </summary>
Public Class cNotifyRecip

    Private mintRecipIndex As Integer = 0
    Private mstrRecipID As String = ""
    Private mstrRecipName As String = ""
    Private mstrRecipType As String = ""
    Private mobjSecGroup As cNotifyList

    Sub New()
        'create as a single recipient
    End Sub

    ''' <summary>
    ''' Only the index is set here; the ID, name and type stay as empty strings.
    ''' </summary>
    Sub New(ByVal pRecipIndex As Integer)
        'create as a group, initialize the memory
        'for group member recipients
        mintRecipIndex = pRecipIndex
        mobjSecGroup = New cNotifyList
    End Sub

    Sub New(ByVal pRecipIndex As Integer, ByVal pRecipID As String, ByVal pRecipName As String, ByVal pRecipType As String)
        'create as a single recipient
        mintRecipIndex = pRecipIndex
        mstrRecipID = pRecipID
        mstrRecipName = pRecipName
        mstrRecipType = pRecipType
        mobjSecGroup = New cNotifyList
    End Sub

    Public Property SecGroup() As cNotifyList
        Get
            Return mobjSecGroup
        End Get
        Set(ByVal Value As cNotifyList)
            mobjSecGroup = Value
        End Set
    End Property

    Public Property RecipientID() As String
        Get
            Return mstrRecipID
        End Get
        Set(ByVal Value As String)
            mstrRecipID = Value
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

    Public Property RecipientType() As String
        Get
            Return mstrRecipType
        End Get
        Set(ByVal Value As String)
            mstrRecipType = Value
        End Set
    End Property

End Class
