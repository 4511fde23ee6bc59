Option Explicit On

''' <summary>
''' Growable list of notification recipients. A recipient's SecGroup is itself a cNotifyList, so
''' lists can nest.
''' </summary>
Public Class cNotifyList
    Private maRecips() As cNotifyRecip

    Sub New()
        'create with no memory allocated
    End Sub

    ''' <summary>
    ''' Fills the slots with group recipients indexed 0 to pCapacity - 1, each with an empty
    ''' SecGroup.
    ''' </summary>
    Public Sub New(ByVal pCapacity As Integer)

        ReDim maRecips(pCapacity - 1)
        Dim intCounter As Integer
        For intCounter = 0 To pCapacity - 1
            maRecips(intCounter) = New cNotifyRecip(intCounter)
        Next
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                Count = maRecips.Length
            Catch ex As System.Exception
                Count = 0
            End Try
        End Get
    End Property

    Public Function Add(ByVal pRecipID As String, ByVal pRecipName As String, ByVal pRecipType As String) As cNotifyRecip
        'add a Notification Recipient to the array and
        'expand the array for the new element

        Dim intNumItems As Integer = Count
        ReDim Preserve maRecips(intNumItems)
        ' The recipient index is its position at the time it was added.
        maRecips(intNumItems) = New cNotifyRecip(intNumItems, pRecipID, pRecipName, pRecipType)

        'return the new element so the caller can act with it
        Add = maRecips(intNumItems)
    End Function

    ''' <summary>
    ''' Stores the caller's object itself, so its index is kept as is and later changes made through
    ''' either reference are shared.
    ''' </summary>
    Public Function Add(ByVal pRecip As skatelib.cNotifyRecip) As cNotifyRecip
        'add a Notification Recipient to the array and
        'expand the array for the new element
        Dim intNumItems As Integer = Count
        ReDim Preserve maRecips(intNumItems)
        maRecips(intNumItems) = pRecip

        Return maRecips(intNumItems)
    End Function

    Public Function Item(ByVal Index As Integer) As cNotifyRecip
        Try
            Return maRecips(Index)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
