''' <summary>
''' The capture dialogs that are open: each frmDialog adds itself when built and removes itself when
''' it closes. CloseDialogs and UpdateDialogs walk the list.
''' </summary>
Public Class DialogCollection

    Public Shared ReadOnly Forms As New FormList

    ''' <summary>
    ''' For Each walks a copy, so a dialog that closes (and so removes itself) inside the loop does
    ''' not end the walk.
    ''' </summary>
    Public Class FormList
        Inherits System.Collections.ObjectModel.Collection(Of Form)

        Public Shadows Function GetEnumerator() As IEnumerator(Of Form)
            Return New List(Of Form)(Me).GetEnumerator()
        End Function

    End Class

End Class
