Imports System.IO

Public Class UtilitiesTests

    <Fact>
    Public Sub EncryptDecryptRoundTripWithTheCallersKey()
        Dim secret As String = AutoLib.Utilities.Encrypt("proxy-password", "YOUR-UNLOCK-KEY")
        Assert.NotEqual("proxy-password", secret)
        Assert.Equal("proxy-password", AutoLib.Utilities.Decrypt(secret, "YOUR-UNLOCK-KEY"))
    End Sub

    <Fact>
    Public Sub AnotherKeyGivesAnEmptyAnswer()
        Assert.Equal("", AutoLib.Utilities.Encrypt("proxy-password", "WRONG"))
        Assert.Equal("", AutoLib.Utilities.Decrypt(AutoLib.Utilities.Encrypt("x", "YOUR-UNLOCK-KEY"), "WRONG"))
    End Sub

    <Fact>
    Public Sub CreateClientDataFileWritesItsSixLines()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            Assert.True(AutoLib.Utilities.CreateClientDataFile("http://127.0.0.1:8080", 7, "proxy:3128", "bob", "pw", True, path))
            Dim lines As String() = File.ReadAllLines(path)
            Assert.Equal(6, lines.Length)
            Assert.Equal("WSURL=http://127.0.0.1:8080/skateservices/skateservices.asmx", lines(0))
            Assert.Equal("ServerID=7", lines(1))
            Assert.Equal("ProxyServer=proxy:3128", lines(2))
            Assert.Equal("bob", AutoLib.Utilities.Decrypt(lines(3).Substring("ProxyUserName=".Length), "YOUR-UNLOCK-KEY"))
            Assert.Equal("pw", AutoLib.Utilities.Decrypt(lines(4).Substring("ProxyPWD=".Length), "YOUR-UNLOCK-KEY"))
            Assert.Equal("BypassProxy=True", lines(5))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ResolveUpdaterURLReplacesTheServicePathAfterTheHost()
        Assert.Equal("http://host/skateservices/skateservices.asmx", AutoLib.Utilities.ResolveUpdaterURL("http://host/other/old.asmx"))
        Assert.Equal("http://host/skateservices/skateservices.asmx", AutoLib.Utilities.ResolveUpdaterURL("http://host"))
        Assert.Equal("http://host/x/y.asmx", AutoLib.Utilities.ResolveUpdaterURL("http://host/", "x/y.asmx"))
    End Sub

    <Fact>
    Public Sub ResolveKeyedPathPutsTheFolderInFrontOfTheRest()
        Dim appData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Assert.Equal(AutoLib.Utilities.EnsureBackSlash(appData) & "Skate\a.txt", AutoLib.Utilities.ResolveKeyedPath("[applicationdata]\Skate\a.txt"))
        Assert.Equal("a.txt", AutoLib.Utilities.ResolveKeyedPath("[FOO]\a.txt"))
        Assert.Equal("c:\plain", AutoLib.Utilities.ResolveKeyedPath("c:\plain"))
    End Sub

End Class
