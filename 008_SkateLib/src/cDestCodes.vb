Option Explicit On 

Public Class cDestCodes
    Private maCodes() As cDestCode

    Public Sub New()
        'the default of this class is to create the array with no capacity
    End Sub

    ''' <summary>
    ''' Slots are filled with blank codes, so Count is pCapacity and later Adds go after them.
    ''' </summary>
    Public Sub New(ByVal pCapacity As Integer)
        'create the default size
        ReDim maCodes(pCapacity - 1)
        Dim intCounter As Integer
        For intCounter = 0 To pCapacity - 1
            maCodes(intCounter) = New cDestCode
        Next
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                ' Length throws while the array is still Nothing, and that case counts as 0.
                Count = maCodes.Length
            Catch ex As System.Exception
                Count = 0
            End Try
        End Get
    End Property

    Public Function Add(ByVal pDestCode As Integer, ByVal pDescription As String) As cDestCode
        'add a new destination code to the array and
        'expand the array for the new element

        'element count is 1 less than the array length
        Dim intNumItems As Integer = Count
        ' ReDim Preserve copies into a new array one longer. With Count 2, the new code goes to
        ' index 2.
        ReDim Preserve maCodes(intNumItems)
        maCodes(intNumItems) = New cDestCode(pDestCode, pDescription)

        'return the new element so the caller can act with it
        Add = maCodes(intNumItems)
    End Function

    Public Function Item(ByVal Index As Integer) As cDestCode
        ' Returns Nothing for an index outside 0 to Count - 1.
        Try
            'return the requested element to the caller
            Item = maCodes(Index)
        Catch ex As Exception
            Item = Nothing
        End Try
    End Function

End Class
