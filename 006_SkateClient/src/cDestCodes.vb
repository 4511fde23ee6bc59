''' <summary>
''' A growable array of cDestCode. The capacity constructor fills every slot with a blank entry that
''' counts toward Count, and Add appends after those: New(2) then Add gives index 2 and Count 3.
''' Count is 0 before any array exists, and Item returns Nothing for an index out of range.
''' </summary>
Public Class cDestCodes

	Private maCodes() As cDestCode

	Public Sub New()

	End Sub

	Public Sub New(ByVal pCapacity As Integer)
		ReDim maCodes((pCapacity - 1))

		Dim ndx As Integer = 0
		For ndx = 0 To pCapacity - 1
			maCodes(ndx) = New cDestCode
		Next
	End Sub

	Public ReadOnly Property Count() As Integer
		Get
			Try
				Return maCodes.Length
			Catch ex As Exception
				Return 0
			End Try
		End Get
	End Property

    'Returns the item that was added
    Public Function Add(ByVal pDestCode As Integer, ByVal pDescription As String) As cDestCode
        Dim x As Integer = Me.Count
        ReDim Preserve maCodes(x)
        maCodes(x) = New cDestCode(pDestCode, pDescription)
        Return maCodes(x)
    End Function


    Public Function Item(ByVal Index As Integer) As cDestCode

		Try
			Return maCodes(Index)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

End Class
