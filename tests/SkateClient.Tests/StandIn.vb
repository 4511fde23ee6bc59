Imports System.Net.Sockets

''' <summary>
''' What the client's jobs run against: the SkateServices stand-in server, started on its own port
''' over a copy of its data, and the client's globals (settings from the shipped skate.net.config
''' pointed at that server, folders and log under a temporary root).
''' </summary>
Public Class StandIn
    Implements IDisposable

    Public Const Port As Integer = 8192
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "skateclient-tests-" & Process.GetCurrentProcess().Id.ToString())
    Private ReadOnly mobjServer As Process

    Public Sub New()
        Dim repo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        Dim stub As String = Path.Combine(repo, "stubs", "SkateServices")

        CopyFolder(Path.Combine(stub, "data"), Path.Combine(Root, "data"))
        mobjServer = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(stub, "site", "bin", "AsmxHost.exe") & """ """ & Path.Combine(stub, "site") & """ " & Port & " """ & Path.Combine(Root, "data") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        WaitForPort()

        For Each dir As String In {"users", "working", "failover", "trackno", "log", "capture"}
            Directory.CreateDirectory(Path.Combine(Root, dir))
        Next
        ResetSettings()
        gobjLog = New SkateLib.Logger(gobjSettings.LogDir, 100, "skate.log")
    End Sub

    Public ReadOnly Property ConfigPath As String
        Get
            Return Path.Combine(Root, "skate.net.config")
        End Get
    End Property

    ''' <summary>Starts a test from the config file that ships with the client.</summary>
    Public Sub ResetSettings()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "skate.net.config"), ConfigPath, True)
        LoadSettings()
    End Sub

    ''' <summary>Reads the config file again, as the client does at start.</summary>
    Public Sub LoadSettings()
        gobjSettings = New cSettings(ConfigPath, True)
        gobjSettings.DefaultWSURL = "http://127.0.0.1:" & Port & "/skateservices/skateservices.asmx"
        gobjSettings.UsersDirectory = Path.Combine(Root, "users") & "/"
        gobjSettings.WorkingFolder = Path.Combine(Root, "working") & "/"
        gobjSettings.FailureDir = Path.Combine(Root, "failover") & "/"
        gobjSettings.TrackNoDir = Path.Combine(Root, "trackno") & "/"
        gobjSettings.LogDir = Path.Combine(Root, "log") & "/"
        gobjSettings.BlackIceDirectory = Path.Combine(Root, "capture") & "/"
    End Sub

    ''' <summary>The profile file a single-mode login keeps for the Windows user.</summary>
    Public ReadOnly Property SingleProfile As String
        Get
            Return gobjSettings.UsersDirectory & SystemInformation.UserName & ".xml"
        End Get
    End Property

    Public Shared Function Credentials(ByVal pRHAID As String, ByVal pPassword As String) As cActivationData
        Return New cActivationData With {.RHAID = pRHAID, .Password = pPassword}
    End Function

    Private Sub WaitForPort()
        For i As Integer = 1 To 150
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
        Throw New InvalidOperationException("The SkateServices stand-in did not start on port " & Port)
    End Sub

    Private Shared Sub CopyFolder(ByVal pFrom As String, ByVal pTo As String)
        Directory.CreateDirectory(pTo)
        For Each f As String In Directory.GetFiles(pFrom)
            File.Copy(f, Path.Combine(pTo, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(pFrom)
            CopyFolder(d, Path.Combine(pTo, Path.GetFileName(d)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            mobjServer.Kill()
        Catch ex As Exception
        End Try
        Try
            Directory.Delete(Root, True)
        Catch ex As Exception
        End Try
    End Sub

End Class

<CollectionDefinition("client")>
Public Class ClientCollection
    Implements ICollectionFixture(Of StandIn)
End Class

''' <summary>
''' Answers the modal dialogs a job opens (message boxes, the login dialog): while it lives, each
''' modal form that shows is handed to the answer, and its caption noted.
''' </summary>
Public Class DialogAnswerer
    Implements IDisposable

    Private WithEvents mobjTimer As New Timer With {.Interval = 100}
    Private ReadOnly mobjAnswer As Action(Of Form)
    Private ReadOnly mobjDone As New HashSet(Of Form)
    Public ReadOnly Captions As New List(Of String)

    Public Sub New(ByVal pAnswer As Action(Of Form))
        mobjAnswer = pAnswer
        mobjTimer.Start()
    End Sub

    ''' <summary>Closes every dialog with the given result.</summary>
    Public Shared Function Press(ByVal pResult As DialogResult) As DialogAnswerer
        Return New DialogAnswerer(Sub(f) f.DialogResult = pResult)
    End Function

    Private Sub mobjTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mobjTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Modal AndAlso f.Visible AndAlso Not mobjDone.Contains(f) Then
                mobjDone.Add(f)
                Captions.Add(f.Text)
                mobjAnswer(f)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjTimer.Stop()
        mobjTimer.Dispose()
    End Sub

End Class

Public Module Tray

    ''' <summary>The tray menu item of the main form with this text, searched in submenus too.</summary>
    Public Function TrayItem(ByVal pText As String) As MenuItem
        Return FindItem(mainForm.sysTray.ContextMenu.MenuItems, pText)
    End Function

    Private Function FindItem(ByVal pItems As Menu.MenuItemCollection, ByVal pText As String) As MenuItem
        For Each item As MenuItem In pItems
            If item.Text = pText Then Return item
            Dim child = FindItem(item.MenuItems, pText)
            If child IsNot Nothing Then Return child
        Next
        Return Nothing
    End Function

    Public Sub CloseMainForm()
        If mainForm Is Nothing Then Exit Sub
        ' Its capture printer stops, so no later test's print job goes to it.
        Dim printer = TryCast(GetType(frmMain).GetField("mobjPDFPrinter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mainForm), BIPRNDRVLib.BiPrnDrv)
        If printer IsNot Nothing Then printer.StopCapture()
        mainForm.sysTray.Visible = False
        mainForm.sysScanTray.Visible = False
        mainForm.Dispose()
        mainForm = Nothing
    End Sub

End Module
