Option Explicit On

''' <summary>
''' Growable list of the fax numbers a server does not allow, indexed in the order they were added.
''' </summary>
Public Class cBlackList
    Private maNumbers() As cBlackListNumber

    Public Sub New()
        'the default of this class is to create the array with no capacity
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                ' Length throws while the array is still Nothing, and that case counts as 0.
                Count = maNumbers.Length
            Catch ex As System.Exception
                Count = 0
            End Try
        End Get
    End Property

    Public Function Add(ByVal pFaxNumber As String) As cBlackListNumber
        Dim intNumItems As Integer = Count
        ReDim Preserve maNumbers(intNumItems)
        maNumbers(intNumItems) = New cBlackListNumber(pFaxNumber)

        'return the new element so the caller can act with it
        Return maNumbers(intNumItems)
    End Function

    Public Function Item(ByVal Index As Integer) As cBlackListNumber
        ' Returns Nothing for an index outside 0 to Count - 1.
        Try
            Return maNumbers(Index)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' True when the number is listed exactly as given.
    ''' </summary>
    Public Function FaxNumberExists(ByVal pFaxNumber As String) As Boolean
        Dim intIdx As Integer
        For intIdx = 0 To Count - 1
            If maNumbers(intIdx).FaxNumber = pFaxNumber Then Return True
        Next
        Return False
    End Function

End Class
