Public Class frmFaxConfirm

    Private mflgConfirmed As Boolean = False

    Public Sub InitializeDialog(ByRef pRecipients As SkateLib.cFaxRecips, ByVal pManualFax As String)
        Dim intLoop As Integer = 0
        lstFaxList.Items.Clear()
        For intLoop = 0 To pRecipients.Count - 1
            Dim tmpRecip As SkateLib.cFaxRecip = pRecipients.Item(intLoop)
            lstFaxList.Items.Add(tmpRecip.PhoneNumber & "" & vbTab & "(" & tmpRecip.RecipientName & ")")
        Next intLoop

        ' pManualFax must not be Nothing, or Trim throws.
        Dim strManualFax As String = pManualFax.Trim
        If strManualFax.Length > 0 Then
            ' Parts are not trimmed and empty ones are kept, so "a;;b" adds a blank row.
            Dim astrManualFax() As String = strManualFax.Split(";"c)
            For Each strFax As String In astrManualFax
                lstFaxList.Items.Add(strFax & "" & vbTab & "(manual entry)")
            Next strFax
        End If
    End Sub

    Public ReadOnly Property Confirmed() As Boolean
        Get
            Return mflgConfirmed
        End Get
    End Property
    Private Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        mflgConfirmed = True
        ' Setting the result ends ShowDialog and hides the form without closing it, so the caller can still
        ' read Confirmed; Hide alone would leave the owner disabled under Mono.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        mflgConfirmed = False
        ' Setting the result ends ShowDialog as Hide does; after Hide alone Mono leaves the owner disabled.
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
