Imports System.IO
Imports System.Net

''' <summary>
''' Start of the updater. Reads the client data file the capture client writes on exit (skate.dat),
''' asks the SkateServices web service for the update file list, and fetches each file that is newer
''' than, or missing from, the client's folder. Arguments (both optional): the data file, the client's
''' folder. Without them the shared skate folder's skate.dat and the updater's own folder are used.
''' </summary>
Module basMain

    Public gobjLog As SkateLib.Logger

    Private Const UNLOCK_KEY As String = "YOUR-UNLOCK-KEY"

    Public Function Main(ByVal pArgs() As String) As Integer
        Dim lstrDataFile As String = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "skate"), "skate.dat")
        Dim lstrClientDir As String = My.Application.Info.DirectoryPath

        If pArgs.Length > 0 Then lstrDataFile = pArgs(0)
        If pArgs.Length > 1 Then lstrClientDir = pArgs(1)

        gobjLog = New SkateLib.Logger(Path.GetDirectoryName(Path.GetFullPath(lstrDataFile)), 100, "skupdater.log")
        Try
            Return UpdateClient(lstrDataFile, lstrClientDir)
        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
            Console.Error.WriteLine("SKUpdater: " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 when done, 1 when the data file gives no service URL (the client writes a bare
    ''' service path there when its user has none).
    ''' </summary>
    Private Function UpdateClient(ByVal pDataFile As String, ByVal pClientDir As String) As Integer
        Dim lobjData As Dictionary(Of String, String) = ReadDataFile(pDataFile)
        Dim lstrURL As String = ""
        Dim lintServerID As Integer
        Dim ws As SkateServices.SkateServices
        Dim lobjList As New SkateLib.SKFileList
        Dim lobjFile As SkateLib.SKFileInfo
        Dim lintCount As Integer = 0

        lobjData.TryGetValue("WSURL", lstrURL)
        If Not Uri.IsWellFormedUriString(lstrURL, UriKind.Absolute) Then
            gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.fcError, "No web service URL in " & pDataFile & "; nothing updated.", 0, Nothing)
            Console.Error.WriteLine("SKUpdater: no web service URL in " & pDataFile & "; nothing updated.")
            Return 1
        End If
        lintServerID = SkateLib.Utilities.StringToInt(GetValue(lobjData, "ServerID"))

        ws = New SkateServices.SkateServices
        ws.SKInfoHeaderValue = New SkateServices.SKInfoHeader
        ws.Url = AutoLib.Utilities.ResolveUpdaterURL(lstrURL)
        ws.Timeout = 2 * 60000
        SetProxy(ws, lobjData)

        gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.fcInfo, "Update version at " & ws.Url & ": " & ws.GetAppLocalVersion(lintServerID), 0, Nothing)
        If Not lobjList.LoadXML(ws.GetAppUpdateFileList(lintServerID)) Then
            Throw New ApplicationException("The update file list from " & ws.Url & " could not be read. " & ws.SKInfoHeaderValue.ErrString)
        End If

        For i As Integer = 0 To lobjList.Count - 1
            lobjFile = lobjList.Item(i)
            Dim lstrTarget As String = Path.Combine(pClientDir, lobjFile.FileName)
            If IsNewer(lobjFile, lstrTarget) Then
                lobjFile.FileBuffer = ws.GetAppUpdateFile(lintServerID, lobjFile.FileName)
                lobjFile.ExtractImageFile(lstrTarget)
                gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.fcInfo, "Updated " & lstrTarget, 0, Nothing)
                lintCount += 1
            End If
        Next
        gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.fcInfo, lintCount & " file(s) updated in " & pClientDir, 0, Nothing)
        Return 0
    End Function

    ''' <summary>
    ''' True when the installed file is missing or its file version is lower than the listed one.
    ''' </summary>
    Private Function IsNewer(ByVal pFile As SkateLib.SKFileInfo, ByVal pTarget As String) As Boolean
        If Not File.Exists(pTarget) Then Return True
        Dim lobjVer As FileVersionInfo = FileVersionInfo.GetVersionInfo(pTarget)
        Dim lobjInstalled As New Version(lobjVer.FileMajorPart, lobjVer.FileMinorPart, lobjVer.FileBuildPart, lobjVer.FilePrivatePart)
        Return New Version(pFile.VersionMajor, pFile.VersionMinor, pFile.VersionRevision, pFile.VersionBuild) > lobjInstalled
    End Function

    ''' <summary>
    ''' Reads the Key=Value lines of the data file written by AutoLib.Utilities.CreateClientDataFile.
    ''' </summary>
    Private Function ReadDataFile(ByVal pDataFile As String) As Dictionary(Of String, String)
        Dim lobjData As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If Not File.Exists(pDataFile) Then Return lobjData
        For Each lstrLine As String In File.ReadAllLines(pDataFile)
            Dim lintPos As Integer = lstrLine.IndexOf("=")
            If lintPos > 0 Then lobjData(lstrLine.Substring(0, lintPos).Trim) = lstrLine.Substring(lintPos + 1).Trim
        Next
        Return lobjData
    End Function

    Private Function GetValue(ByVal pData As Dictionary(Of String, String), ByVal pKey As String) As String
        Dim lstrValue As String = ""
        If pData.TryGetValue(pKey, lstrValue) Then Return lstrValue
        Return ""
    End Function

    ''' <summary>
    ''' With BypassProxy set the service keeps its default proxy; otherwise the data file's proxy and
    ''' its credentials (encrypted with AutoLib) are used.
    ''' </summary>
    Private Sub SetProxy(ByVal pService As SkateServices.SkateServices, ByVal pData As Dictionary(Of String, String))
        If SkateLib.Utilities.StringToBool(GetValue(pData, "BypassProxy")) Then Return
        Dim lstrServer As String = GetValue(pData, "ProxyServer")
        If lstrServer.Length = 0 Then Return
        Dim lobjProxy As New WebProxy(lstrServer, True)
        Dim lstrUser As String = AutoLib.Utilities.Decrypt(GetValue(pData, "ProxyUserName"), UNLOCK_KEY)
        Dim lstrPWD As String = AutoLib.Utilities.Decrypt(GetValue(pData, "ProxyPWD"), UNLOCK_KEY)
        If lstrUser.Length > 0 And lstrPWD.Length > 0 Then
            lobjProxy.Credentials = New NetworkCredential(lstrUser, lstrPWD)
        End If
        pService.Proxy = lobjProxy
    End Sub

End Module
