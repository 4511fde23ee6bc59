Public Class LoggerTests

    <Fact>
    Public Sub WritesEntriesAndRollsTheFileOverAtItsLimit()
        Using dir As New TempFolder
            ' The logger builds its paths with a backslash, as on Windows; the test does the same.
            Dim live As String = dir.Path & "\skate.log"
            Dim log As New Logger(dir.Path, 1)

            log.WriteEntry(Logger.fcLogEntryTypes.Information, "first entry", 7)
            Dim text As String = File.ReadAllText(live)
            Assert.Contains("INFO", text)
            Assert.Contains("7 - first entry", text)
            Assert.False(File.Exists(live & "2"))

            ' Past 1 KB the next entry moves the full file to skate.log2 and starts a new one.
            While New FileInfo(live).Length <= 1024
                log.WriteEntry(Logger.fcLogEntryTypes.Warning, New String("x"c, 200))
            End While
            log.WriteEntry(Logger.fcLogEntryTypes.fcError, "after rollover")

            Assert.Contains("first entry", File.ReadAllText(live & "2"))
            Dim fresh As String = File.ReadAllText(live)
            Assert.Contains("ERROR", fresh)
            Assert.Contains("after rollover", fresh)
            Assert.DoesNotContain("first entry", fresh)
        End Using
    End Sub

End Class
