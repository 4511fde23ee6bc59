Public Class cPayerList
    Private maPayers() As String

    Public Sub New()
        'the default of this class is to create the array with no capacity
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                ' Before the first Add the array is Nothing, so this reports 0.
                Count = maPayers.Length
            Catch ex As System.Exception
                Count = 0
            End Try
        End Get
    End Property

    Public Sub Add(ByVal pPayer As String)
        'add the new item to the array and
        'expand the array for the new element

        'element count is 1 less than the array length
        Dim intNumItems As Integer = Count
        ' Each call copies the whole array into one a slot longer. Nothing is stored as given.
        ReDim Preserve maPayers(intNumItems)
        maPayers(intNumItems) = pPayer
    End Sub

    Public Function Item(ByVal Index As Integer) As String
        ' Returns Nothing for an out-of-range index.
        Try
            Return maPayers(Index)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
