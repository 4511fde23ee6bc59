''' <summary>
''' Communal mode: login and logout from the tray menu, and logout after the inactivity timeout.
''' </summary>
<Collection("client")>
Public Class CommunalTests
    Implements IDisposable

    Private ReadOnly mobjEnv As StandIn

    Public Sub New(ByVal pEnv As StandIn)
        mobjEnv = pEnv
        mobjEnv.ResetSettings()
        gobjSettings.CommunalMode = True
        File.Delete(gobjSettings.UsersDirectory & "1002.xml")
        gobjCurrentUser = New cUserCommunal
        mainForm = New frmMain()
        mainForm.Initialize()
    End Sub

    ''' <summary>Fills the login dialog with the credentials (Nothing cancels it); other dialogs get OK.</summary>
    Private Shared Function LoginAs(ByVal pRHAID As String, ByVal pPassword As String) As DialogAnswerer
        Return New DialogAnswerer(
            Sub(f)
                Dim login = TryCast(f, frmLogin)
                If login Is Nothing Then
                    f.DialogResult = DialogResult.OK
                ElseIf pRHAID Is Nothing Then
                    login.cmdCancel.PerformClick()
                Else
                    login.txtRHAID.Text = pRHAID
                    login.txtPassword.Text = pPassword
                    login.cmdOK.PerformClick()
                End If
            End Sub)
    End Function

    <Fact>
    Public Sub LoginAndLogoutFromTheTray()
        Using answer = LoginAs("1002", "skate1002")
            TrayItem("Login...").PerformClick()
        End Using
        Assert.True(gobjCurrentUser.LoggedIn)
        Assert.Equal("GaltaTec - " & gobjCurrentUser.RHAName & " is logged in.", mainForm.sysTray.Text)

        ' Chosen while logged in, the item logs out and asks for the next login, cancelled here.
        Using answer = LoginAs(Nothing, Nothing)
            TrayItem("Logout " & gobjCurrentUser.RHAName).PerformClick()
        End Using
        Assert.False(gobjCurrentUser.LoggedIn)
        Assert.Equal("GaltaTec - No user logged in.", mainForm.sysTray.Text)

        ' The next login finds the stored profile and checks the password at the server.
        Using answer = LoginAs("1002", "wrong")
            TrayItem("Login...").PerformClick()
        End Using
        Assert.False(gobjCurrentUser.LoggedIn)
        Using answer = LoginAs("1002", "skate1002")
            TrayItem("Login...").PerformClick()
        End Using
        Assert.True(gobjCurrentUser.LoggedIn)
    End Sub

    <Fact>
    Public Sub InactivityLogsTheUserOut()
        Using answer = DialogAnswerer.Press(DialogResult.OK)
            Assert.True(gobjCurrentUser.Login(StandIn.Credentials("1002", "skate1002")))
        End Using

        mainForm.ActivityLapse = gobjSettings.CommunalTimeout - 1
        Assert.True(gobjCurrentUser.LoggedIn)
        mainForm.ActivityLapse = gobjSettings.CommunalTimeout
        Assert.False(gobjCurrentUser.LoggedIn)
        Assert.Equal("GaltaTec - No user logged in.", mainForm.sysTray.Text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMainForm()
    End Sub

End Class
