Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SkateServices stand-in server on a free port over a copy of its data folder, whose update
''' payload is three versioned assemblies of this test run under the names Alpha, Beta and Gamma.
''' </summary>
Public Class StandInServer
    Implements IDisposable

    Public ReadOnly Url As String
    Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "skupd-data-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Shared BinDir As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly mobjServer As Process

    Public Sub New()
        Dim stubDir As String = BinDir
        Do Until Directory.Exists(Path.Combine(stubDir, "stubs"))
            stubDir = Path.GetDirectoryName(stubDir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        stubDir = Path.Combine(stubDir, "stubs", "SkateServices")
        CopyDir(Path.Combine(stubDir, "data"), DataDir)
        Dim updateDir As String = Path.Combine(DataDir, "update")
        Directory.Delete(updateDir, True)
        Directory.CreateDirectory(updateDir)
        File.Copy(Path.Combine(BinDir, "xunit.core.dll"), Path.Combine(updateDir, "Alpha.dll"))
        File.Copy(Path.Combine(BinDir, "xunit.assert.dll"), Path.Combine(updateDir, "Beta.dll"))
        File.Copy(Path.Combine(BinDir, "xunit.execution.desktop.dll"), Path.Combine(updateDir, "Gamma.dll"))

        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        mobjServer = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(stubDir, "site", "bin", "AsmxHost.exe") & """ """ & Path.Combine(stubDir, "site") & """ " & port & " """ & DataDir & """") With {.UseShellExecute = False})
        Url = "http://127.0.0.1:" & port & "/"
        For i As Integer = 1 To 60
            Try
                Using client As New WebClient
                    client.DownloadString(Url & "skateservices/skateservices.asmx?WSDL")
                End Using
                Exit For
            Catch ex As WebException
                Threading.Thread.Sleep(500)
            End Try
        Next
    End Sub

    Private Shared Sub CopyDir(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyDir(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mobjServer.HasExited Then mobjServer.Kill()
        Directory.Delete(DataDir, True)
    End Sub
End Class

Public Class UpdaterTests
    Implements IClassFixture(Of StandInServer), IDisposable

    Private ReadOnly mobjServer As StandInServer
    Private ReadOnly mstrWork As String = Path.Combine(Path.GetTempPath(), "skupd-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mstrClientDir As String
    Private ReadOnly mstrDataFile As String

    Public Sub New(ByVal server As StandInServer)
        mobjServer = server
        mstrClientDir = Path.Combine(mstrWork, "client")
        Directory.CreateDirectory(mstrClientDir)
        mstrDataFile = Path.Combine(mstrWork, "skate.dat")
        ' Installed: Alpha older than the payload's (xunit.abstractions 2.0 against xunit.core 2.9),
        ' Beta the same file as the payload's; Gamma missing.
        File.Copy(Path.Combine(StandInServer.BinDir, "xunit.abstractions.dll"), Path.Combine(mstrClientDir, "Alpha.dll"))
        File.Copy(Path.Combine(StandInServer.BinDir, "xunit.assert.dll"), Path.Combine(mstrClientDir, "Beta.dll"))
        File.SetLastWriteTime(Path.Combine(mstrClientDir, "Beta.dll"), New Date(2020, 1, 1))
    End Sub

    ''' <summary>
    ''' Runs the updater as its start command does: SKUpdater.exe [data file] [client folder].
    ''' </summary>
    Private Function RunUpdater() As Integer
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(StandInServer.BinDir, "SKUpdater.exe") & """ """ & mstrDataFile & """ """ & mstrClientDir & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(info)
            Assert.True(p.WaitForExit(120000))
            Return p.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub UpdaterReplacesTheOldFileAddsTheMissingOneAndLeavesTheCurrentOne()
        AutoLib.Utilities.CreateClientDataFile(mobjServer.Url, 1, "", "", "", True, mstrDataFile)

        Assert.Equal(0, RunUpdater())

        Dim payload As String = Path.Combine(mobjServer.DataDir, "update")
        Assert.Equal(File.ReadAllBytes(Path.Combine(payload, "Alpha.dll")), File.ReadAllBytes(Path.Combine(mstrClientDir, "Alpha.dll")))
        Assert.Equal(File.ReadAllBytes(Path.Combine(payload, "Gamma.dll")), File.ReadAllBytes(Path.Combine(mstrClientDir, "Gamma.dll")))
        Assert.Equal(New Date(2020, 1, 1), File.GetLastWriteTime(Path.Combine(mstrClientDir, "Beta.dll")))
    End Sub

    <Fact>
    Public Sub ADataFileWithoutAURLIsReportedAndChangesNothing()
        AutoLib.Utilities.CreateClientDataFile("", 1, "", "", "", True, mstrDataFile)
        Dim before As String() = Directory.GetFiles(mstrClientDir)
        Dim alpha As Byte() = File.ReadAllBytes(Path.Combine(mstrClientDir, "Alpha.dll"))

        Assert.Equal(1, RunUpdater())

        Assert.Equal(before, Directory.GetFiles(mstrClientDir))
        Assert.Equal(alpha, File.ReadAllBytes(Path.Combine(mstrClientDir, "Alpha.dll")))
        Assert.Contains("No web service URL", File.ReadAllText(Path.Combine(mstrWork, "skupdater.log")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mstrWork, True)
    End Sub
End Class
