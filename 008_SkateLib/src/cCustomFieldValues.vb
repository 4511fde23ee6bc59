''' <summary>
''' Ordered list of field value strings, indexed in the order they were added.
''' </summary>
Public Class cCustomFieldValues
    Private maFieldValues As String()

    Public Sub New()
        ' The default action when calling new - no capacity value present
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                ' The array is Nothing before the first Add, which makes Length throw, so Count is
                ' then 0.
                Count = maFieldValues.Length
            Catch ex As System.Exception
                Count = 0
            End Try
        End Get
    End Property

    Public Sub Add(ByVal pFieldValue As String)
        'add the new item to the array and
        'expand the array for the new element

        'element count is 1 less than the array length
        Dim intNumItems As Integer = Count
        ' Copies into an array one longer, and the value goes at the old Count.
        ReDim Preserve maFieldValues(intNumItems)
        maFieldValues(intNumItems) = pFieldValue
    End Sub

    Public Function Item(ByVal Index As Integer) As String
        Try
            ' An index outside the list yields Nothing.
            Return maFieldValues(Index)
        Catch Exc As Exception
            Return Nothing
        End Try
    End Function

End Class
