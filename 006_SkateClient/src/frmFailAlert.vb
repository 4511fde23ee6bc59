''' <summary>
''' Shows a notice after a failed file transfer, with a link that opens a support e-mail with a
''' prepared subject and a close button.
''' </summary>
Public Class frmFailAlert

    Private Sub lnkSupport_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        ' Starting a mailto URI hands it to the system's default mail handler.
        System.Diagnostics.Process.Start("mailto:support@northbeam.example?subject=Northbeam GaltaTec failed to transfer GaltaTec files to the Northbeam server.")
        Me.Close()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
