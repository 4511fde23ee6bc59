''' <summary>
''' About window of the tray menu: the program's version and the user logged in.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblVersion.Text = "Version " & Application.ProductVersion
        If gobjCurrentUser IsNot Nothing AndAlso gobjCurrentUser.LoggedIn Then
            lblUser.Text = gobjCurrentUser.RHAName & " is logged in."
        Else
            lblUser.Text = "No user logged in."
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

End Class
