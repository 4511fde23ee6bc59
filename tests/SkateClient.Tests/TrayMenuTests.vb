''' <summary>
''' The tray-menu jobs of a single-user client, with user 1001 activated.
''' </summary>
<Collection("client")>
Public Class TrayMenuTests
    Implements IDisposable

    Private ReadOnly mobjEnv As StandIn

    Public Sub New(ByVal pEnv As StandIn)
        mobjEnv = pEnv
        mobjEnv.ResetSettings()
        File.Delete(mobjEnv.SingleProfile)
        gobjCurrentUser = New cUserSingle
        Using answer = DialogAnswerer.Press(DialogResult.OK)
            gobjCurrentUser.Login(StandIn.Credentials("1001", "skate1001"))
        End Using
        mainForm = New frmMain()
        mainForm.Initialize()
    End Sub

    Private Function StoredProfile() As cUser
        Dim user As New cUserSingle
        user.Login()
        Return user
    End Function

    <Fact>
    Public Sub UpdateUserProfileReloadsItFromTheServer()
        Dim name As String = gobjCurrentUser.RHAName
        gobjCurrentUser.RHAName = "Someone Else"
        gobjCurrentUser.Save()

        TrayItem("Update User Profile").PerformClick()
        Dim waited As Integer = 0
        Do While gflgUpdatingProfile And waited < 300
            Threading.Thread.Sleep(100)
            waited += 1
        Loop

        Assert.Equal(name, gobjCurrentUser.RHAName)
        Assert.Equal(name, StoredProfile().RHAName)
    End Sub

    <Fact>
    Public Sub ResolutionItemIsSavedAndChecked()
        TrayItem("High Resolution").PerformClick()

        Assert.Equal(300S, StoredProfile().XRes)
        Assert.True(TrayItem("High Resolution").Checked)
        Assert.False(TrayItem("Medium Resolution").Checked)
    End Sub

    <Fact>
    Public Sub CaptureModeItemIsSavedAndChecked()
        TrayItem("Text based systems (Output is B/W)").PerformClick()

        mobjEnv.LoadSettings()
        Assert.Equal(CInt(cSettings.skCaptureMode.CaptureModeTextBW), gobjSettings.CaptureMode)
        Assert.True(TrayItem("Text based systems (Output is B/W)").Checked)
        Assert.False(TrayItem("Default").Checked)
    End Sub

    <Fact>
    Public Sub AdminSettingsAreSavedToTheConfigFile()
        Using answer As New DialogAnswerer(
            Sub(f)
                Dim settings = TryCast(f, frmSettings)
                If settings Is Nothing Then
                    f.DialogResult = DialogResult.OK
                Else
                    settings.txtCustomPrintRes.Text = "1200"
                    settings.cmdOK.PerformClick()
                End If
            End Sub)
            TrayItem("Admin Settings...").PerformClick()
        End Using

        mobjEnv.LoadSettings()
        Assert.Equal(1200, gobjSettings.CustomPrintResolution)
    End Sub

    <Fact>
    Public Sub UserSettingsChooseTheServerCapturesGoTo()
        Using answer As New DialogAnswerer(
            Sub(f)
                Dim settings = DirectCast(f, frmUserSettings)
                settings.cboServers.SelectedItem = "North Clinic"
                settings.cmdOK.PerformClick()
            End Sub)
            TrayItem("User Settings...").PerformClick()
        End Using

        Assert.Equal(2, gobjCurrentUser.ServerList.DefaultServer.ServerID)
        Assert.Equal(2, StoredProfile().ServerList.DefaultServer.ServerID)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndTheUser()
        TrayItem("About GaltaTec...").PerformClick()

        Assert.True(aboutForm.Visible)
        Assert.Equal(gobjCurrentUser.RHAName & " is logged in.", aboutForm.lblUser.Text)
        aboutForm.Close()
    End Sub

    <Fact>
    Public Sub HelpUrlCarriesTheTokenTheServerGivesTheUser()
        Assert.Matches("^http://help\.brightline\.example/MyPortal\?token=\w+$", BuildHelpURL())

        gobjCurrentUser.LoggedIn = False
        Assert.Equal("http://help.brightline.example/MyPortal?token=", BuildHelpURL())
    End Sub

    <Fact>
    Public Sub TellUsUrlCarriesTheEncryptedUser()
        Dim url As String = BuildTellUsURL()
        Dim data As String = Web.HttpUtility.UrlDecode(url.Substring(url.IndexOf("data=") + 5))

        Assert.StartsWith("ServerID=1&UserID=1001&IsEmailFound=", LandaRen.Core.Utilities.Encryption.Decrypt(data, "FEEDBACK_ENCRYPTION_KEY", True))
    End Sub

    <Fact>
    Public Sub ExitWritesTheUpdaterFileAndClearsOrphans()
        Dim orphan As String = gobjSettings.BlackIceDirectory & "AAA0001.tif"
        Dim dataFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "skate", "skate.dat")
        File.WriteAllText(orphan, "")
        File.Delete(dataFile)
        Directory.CreateDirectory(Path.GetDirectoryName(dataFile))

        Using answer = DialogAnswerer.Press(DialogResult.OK)
            TrayItem("Exit GaltaTec").PerformClick()
        End Using

        Assert.False(File.Exists(orphan))
        Assert.Contains("ServerID=1", File.ReadAllLines(dataFile))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMainForm()
    End Sub

End Class
