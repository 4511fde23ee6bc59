''' <summary>
''' Start and activation (basMain.Main's login in single-user mode).
''' </summary>
<Collection("client")>
Public Class StartTests

    Private ReadOnly mobjEnv As StandIn

    Public Sub New(ByVal pEnv As StandIn)
        mobjEnv = pEnv
        mobjEnv.ResetSettings()
        File.Delete(mobjEnv.SingleProfile)
    End Sub

    <Fact>
    Public Sub FirstStartActivatesTheAccountAndTheNextStartFindsTheProfile()
        gobjCurrentUser = New cUserSingle

        Using answer = DialogAnswerer.Press(DialogResult.OK)
            Assert.True(gobjCurrentUser.Login(StandIn.Credentials("1001", "skate1001")))
        End Using
        Assert.True(File.Exists(mobjEnv.SingleProfile))

        Dim nextStart As New cUserSingle
        Assert.True(nextStart.Login())
        Assert.Equal("1001", nextStart.RHAID)
        Assert.Equal(2, nextStart.ServerList.Count)
    End Sub

    <Fact>
    Public Sub BadCredentialsGiveTheMessageAndNoProfile()
        gobjCurrentUser = New cUserSingle

        Assert.Equal("Account activation failed for the credentials entered.", ActivateUser(StandIn.Credentials("1001", "wrong")).Message)
        Using answer = DialogAnswerer.Press(DialogResult.OK)
            Assert.False(gobjCurrentUser.Login(StandIn.Credentials("1001", "wrong")))
            Assert.Equal({"GaltaTec"}, answer.Captions)
        End Using
        Assert.False(File.Exists(mobjEnv.SingleProfile))
    End Sub

End Class
