''' <summary>
''' One fax number the server does not allow as a destination.
''' </summary>
Public Class cBlackListNumber
    Private mstrFaxNumber As String = ""

    Public Sub New()
        ' The default action when calling new - no number present
    End Sub
    Public Sub New(ByVal pFaxNumber As String)
        mstrFaxNumber = pFaxNumber
    End Sub

    Public Property FaxNumber() As String
        Get
            Return mstrFaxNumber
        End Get
        Set(ByVal Value As String)
            mstrFaxNumber = Value
        End Set
    End Property

End Class
