Option Explicit On

''' <summary>
''' Growable list of fax recipients. The array stays Nothing until the first Add or the sized
''' constructor.
''' </summary>
Public Class cFaxRecips
    Private maRecips() As cFaxRecip

    Public Sub New()
        'the default of this class is to create the array with no capacity
    End Sub

    ''' <summary>
    ''' Every slot gets a blank recipient, so Count equals pCapacity and Add appends after them. A
    ''' pCapacity of 0 gives an empty list.
    ''' </summary>
    Public Sub New(ByVal pCapacity As Integer)
        'create the default size
        ReDim maRecips(pCapacity - 1)
        Dim intCounter As Integer
        For intCounter = 0 To pCapacity - 1
            maRecips(intCounter) = New cFaxRecip
        Next
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                ' The array is Nothing until first filled, so Length throws and Count reports 0.
                Count = maRecips.Length
            Catch ex As System.Exception
                Count = 0
            End Try
        End Get
    End Property

    Public Function Add(ByVal pDialID As Integer, ByVal pGroupName As String, ByVal pPhoneNum As String, ByVal pRecipName As String) As cFaxRecip
        'add a new fax recipient to the array and
        'expand the array for the new element

        'element count is 1 less than the array length
        Dim intNumItems As Integer = Count
        ' Grows by one slot and copies the array. With Count 3, the new recipient goes to index 3.
        ReDim Preserve maRecips(intNumItems)
        maRecips(intNumItems) = New cFaxRecip(pDialID, pGroupName, pPhoneNum, pRecipName)

        'return the new element so the caller can act with it
        Add = maRecips(intNumItems)
    End Function

    Public Function Item(ByVal Index As Integer) As cFaxRecip
        ' A bad index returns Nothing instead of throwing.
        Try
            'return the requested element to the caller
            Item = maRecips(Index)
        Catch ex As Exception
            Item = Nothing
        End Try
    End Function

End Class
