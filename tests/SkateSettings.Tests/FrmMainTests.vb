Imports System.Text.RegularExpressions

''' <summary>
''' Drives 002's window on the capture client's own config file (/usr/share/skate/skate.net.config under
''' Mono; run under Xvfb). The file and the stored profiles are put back after each test.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    Private ReadOnly mstrConfig As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "skate", "skate.net.config")
    Private ReadOnly mobjSaved As SkateClient.cSettings
    Private ReadOnly mbytConfig As Byte()
    Private ReadOnly mstrMessages As New List(Of String)

    Public Sub New()
        mobjSaved = New SkateClient.cSettings("skate.net.config", False)
        ' The program copies the shipped config from its own folder on first use; the test runner's folder is another.
        If Not File.Exists(mstrConfig) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "skate.net.config"), mstrConfig)
        mbytConfig = File.ReadAllBytes(mstrConfig)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllBytes(mstrConfig, mbytConfig)
    End Sub

    ''' <summary>Shows the window as the program does, with the message boxes it opens answered by pAnswer.</summary>
    Private Function Open(Optional ByVal pAnswer As String = "OK") As SkateSettings.frmMain
        Dim form As New SkateSettings.frmMain()
        Dim answerer As New Timer With {.Interval = 100}
        AddHandler answerer.Tick, Sub()
                                      For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                          If box.GetType().Name <> "MessageBoxForm" Then Continue For
                                          Dim buttons = Controls(box).OfType(Of Button)().ToArray()
                                          If buttons.Length = 0 Then Continue For ' not laid out yet
                                          Dim choice As Button = If(buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = pAnswer), buttons.FirstOrDefault(Function(b) b.Text = "OK"))
                                          If choice Is Nothing Then Continue For
                                          ' Mono's message box keeps its text in a field of its own.
                                          mstrMessages.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box)))
                                          choice.PerformClick()
                                      Next
                                  End Sub
        answerer.Start()
        AddHandler form.Disposed, Sub() answerer.Dispose()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Controls(ByVal pParent As Control) As IEnumerable(Of Control)
        Return pParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    Private Shared Function Find(Of T As Control)(ByVal pForm As Form, ByVal pName As String) As T
        Return CType(pForm.Controls.Find(pName, True)(0), T)
    End Function

    Private Shared Sub Expand(ByVal pForm As Form)
        pForm.GetType().GetMethod("frmMain_KeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
            .Invoke(pForm, {pForm, New KeyEventArgs(Keys.Control Or Keys.Shift Or Keys.Oemtilde)})
    End Sub

    <Fact>
    Public Sub ProxyAndActivationUrlAreSavedAsTheClientReadsThem()
        Using form As SkateSettings.frmMain = Open()
            Find(Of CheckBox)(form, "chkBypassProxy").Checked = False
            Find(Of TextBox)(form, "txtProxyServer").Text = "proxy.clinic.local:3128"
            Find(Of TextBox)(form, "txtProxyUserName").Text = "bob"
            Find(Of TextBox)(form, "txtProxyPWD").Text = "s3cret"
            Find(Of TextBox)(form, "txtDefaultURL").Text = "http://127.0.0.1:8092/skateservices/skateservices.asmx"
            Find(Of Button)(form, "cmdOK").PerformClick()
        End Using

        Assert.Contains("were saved", mstrMessages(0))
        Assert.DoesNotContain("s3cret", File.ReadAllText(mstrConfig))
        Dim client As New SkateClient.cSettings("skate.net.config", False)
        Assert.False(client.BypassProxy)
        Assert.Equal("proxy.clinic.local:3128", client.ProxyServer)
        Assert.Equal("bob", client.ProxyUserName)
        Assert.Equal("s3cret", client.ProxyPWD)
        Assert.Equal("http://127.0.0.1:8092/skateservices/skateservices.asmx", client.DefaultWSURL)
    End Sub

    <Fact>
    Public Sub CommunalModeAndTimeoutAreSavedFromTheHiddenPanel()
        Using form As SkateSettings.frmMain = Open()
            Assert.False(Find(Of GroupBox)(form, "frmeCommunal").Visible)
            Expand(form)
            Assert.True(Find(Of GroupBox)(form, "frmeCommunal").Visible)
            Find(Of CheckBox)(form, "chkCommunal").Checked = True
            Find(Of TextBox)(form, "txtTimeout").Text = "25"
            Find(Of Button)(form, "cmdOK").PerformClick()
        End Using

        Dim client As New SkateClient.cSettings("skate.net.config", False)
        Assert.True(client.CommunalMode)
        Assert.Equal(25, client.CommunalTimeout)
    End Sub

    <Fact>
    Public Sub ATimeoutThatIsNoNumberIsRefusedOnlyWhereItShows()
        Using form As SkateSettings.frmMain = Open()
            Expand(form)
            Find(Of TextBox)(form, "txtTimeout").Text = "ten"
            Find(Of Button)(form, "cmdOK").PerformClick()
        End Using
        Assert.Contains("valid numeric value", mstrMessages(0))
        Assert.Equal(mbytConfig, File.ReadAllBytes(mstrConfig))
    End Sub

    <Fact>
    Public Sub AHiddenTimeoutIsNotCheckedSavedAsZeroAndReadBackAsTheDefault()
        Using form As SkateSettings.frmMain = Open()
            Find(Of TextBox)(form, "txtTimeout").Text = "ten"
            Find(Of Button)(form, "cmdOK").PerformClick()
        End Using
        Assert.Contains("CommunalTimeout=""0""", File.ReadAllText(mstrConfig))
        Assert.Equal(10, New SkateClient.cSettings("skate.net.config", False).CommunalTimeout)
    End Sub

    <Fact>
    Public Sub AnOlderConfigKeepsItsCommunalModeAndApplicationIdThroughApply()
        ' A config written before the upload size limit existed, holding the id the client was installed with.
        Const APP_GUID As String = "6f9619ff-8b86-d011-b42d-00cf4fc964ff"
        Dim config As String = Regex.Replace(Text.Encoding.UTF8.GetString(mbytConfig), " UploadFileSizeLimit=""\d*""", "")
        config = Regex.Replace(config, "CommunalMode=""\w*""", "CommunalMode=""True""")
        File.WriteAllText(mstrConfig, Regex.Replace(config, "AppGUID=""[^""]*""", "AppGUID=""" & APP_GUID & """"))
        Using form As SkateSettings.frmMain = Open()
            Assert.True(Find(Of CheckBox)(form, "chkCommunal").Checked)
            Find(Of Button)(form, "cmdOK").PerformClick()
        End Using

        Dim client As New SkateClient.cSettings("skate.net.config", False)
        Assert.True(client.CommunalMode)
        Assert.Equal(APP_GUID, client.AppGUID)
    End Sub

    <Fact>
    Public Sub DeleteUserProfilesRemovesTheStoredProfiles()
        Dim profiles As String() = Directory.GetFiles(mobjSaved.UsersDirectory, "*.xml")
        Dim kept As Byte()() = profiles.Select(Function(f) File.ReadAllBytes(f)).ToArray()
        Dim profile As String = Path.Combine(mobjSaved.UsersDirectory, "settings-test-user.xml")
        File.WriteAllText(profile, "<User/>")
        Try
            Using form As SkateSettings.frmMain = Open("Yes")
                Expand(form)
                Find(Of Button)(form, "cmdDeleteProfiles").PerformClick()
            End Using
            Assert.Empty(Directory.GetFiles(mobjSaved.UsersDirectory, "*.xml"))
            Assert.Contains("successfully deleted", mstrMessages(1))
        Finally
            For i As Integer = 0 To profiles.Length - 1
                File.WriteAllBytes(profiles(i), kept(i))
            Next
        End Try
    End Sub

End Class
