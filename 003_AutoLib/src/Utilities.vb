' Static helpers for writing a client configuration file and for the small conversions that file
' needs. CreateClientDataFile is the main entry point: it encrypts the proxy credentials with
' Encrypt, rewrites the service address with ResolveUpdaterURL, and writes six key=value lines to
' disk. Decrypt reverses Encrypt and needs the same password and provider to round-trip a value.
' The path, slash, conversion and XML helpers are independent. Most of them turn bad input into an
' empty string, False or 0 instead of throwing.
Imports System.IO
Imports System.Environment
Imports System.Xml
Imports AutoLib.Encryption

''' <summary>
''' helper library for creating client CFG files
''' without requiring direct references to SkateServices
''' </summary>
Public Class Utilities

    ''' <summary>
    ''' A private constructor blocks instantiation, since every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "ClientDataFile: Create"

    ''' <summary>
    ''' create client data file with supplied info and encryption
    ''' </summary>
    Public Shared Function CreateClientDataFile(ByVal WSURL As String, _
                                                ByVal ServerID As Integer, _
                                                ByVal ProxyServer As String, _
                                                ByVal ProxyUserName As String, _
                                                ByVal ProxyPWD As String, _
                                                ByVal BypassProxy As Boolean, _
                                                ByVal FilePath As String) As Boolean

        'encrypt credentials
        Dim EncryptedProxyUser As String = Encrypt(ProxyUserName, "YOUR-UNLOCK-KEY")
        ' Only the two proxy credentials are encrypted. An empty user name or password stays empty
        ' because Encrypt returns empty input unchanged.
        Dim EncryptedProxyPWD As String = Encrypt(ProxyPWD, "YOUR-UNLOCK-KEY")

        'ensure proper URL for updates
        Dim UpdateURL As String = ResolveUpdaterURL(WSURL)

        ' write line vals to client CFG file
        Dim lstrWSURLLine As String = "WSURL=" & UpdateURL
        Dim lstrServerIDLine As String = "ServerID=" & ServerID.ToString
        Dim lstrProxyServerLine As String = "ProxyServer=" & ProxyServer
        Dim lstrProxyUserLine As String = "ProxyUserName=" & EncryptedProxyUser
        Dim lstrProxyPWDLine As String = "ProxyPWD=" & EncryptedProxyPWD
        Dim lstrBypassProxyLine As String = "BypassProxy=" & BypassProxy.ToString

        ' bOK only becomes True after Close succeeds. A failure to open or write the file throws
        ' out of the method rather than returning False.
        Dim bOK As Boolean = False
        Dim SW As StreamWriter
        ' Append is False, so an existing file at FilePath is overwritten, not extended.
        SW = New StreamWriter(FilePath, False)
        SW.WriteLine(lstrWSURLLine)
        SW.WriteLine(lstrServerIDLine)
        SW.WriteLine(lstrProxyServerLine)
        SW.WriteLine(lstrProxyUserLine)
        SW.WriteLine(lstrProxyPWDLine)
        SW.WriteLine(lstrBypassProxyLine)
        SW.Flush()
        SW.Close()
        bOK = True

        Return bOK

    End Function

#End Region

#Region "Encryption, Decryption"

    ''' <summary>
    ''' Returns the encrypted text as Base64. A Nothing StringValue throws on the Length check.
    ''' </summary>
    Public Shared Function Encrypt(ByVal StringValue As String, ByVal UnlockKey As String) As String

        Dim enc As AutoLib.Encryption.Symmetric
        Dim key As AutoLib.Encryption.Data
        Dim encryptedData As AutoLib.Encryption.Data
        Dim password As String

        ' confirm key
        If UnlockKey <> "YOUR-UNLOCK-KEY" Then
            ' A caller passing any other unlock key gets an empty string back, with no exception.
            Return ""
        End If

        ' ignore empty string
        If StringValue.Length = 0 Then
            Return StringValue
        End If

        ' set password
        password = "YOUR-ENCRYPTION-PASSWORD"

        ' Create Symmetric object using Rijndael (AES) encryption
        enc = New AutoLib.Encryption.Symmetric(AutoLib.Encryption.Symmetric.Provider.Rijndael, True)

        ' Create key from password
        key = New AutoLib.Encryption.Data(password)

        ' Encrypt data
        encryptedData = enc.Encrypt(New Encryption.Data(StringValue), key)

        'Return Encrypted string
        Return encryptedData.ToBase64()

    End Function

    ''' <summary>
    ''' Expects Base64 text produced by Encrypt. Both methods must keep the same password and
    ''' provider, or earlier output can no longer be decrypted.
    ''' </summary>
    Public Shared Function Decrypt(ByVal StringValue As String, ByVal UnlockKey As String) As String

        Dim enc As AutoLib.Encryption.Symmetric
        Dim key As AutoLib.Encryption.Data
        Dim encryptedData As AutoLib.Encryption.Data
        Dim decryptedData As AutoLib.Encryption.Data
        Dim password As String

        ' confirm key
        If UnlockKey <> "YOUR-UNLOCK-KEY" Then
            Return ""
        End If

        ' ignore empty string
        If StringValue.Length = 0 Then
            Return StringValue
        End If

        ' set password
        password = "YOUR-ENCRYPTION-PASSWORD"

        ' Create Symmetric object using Rijndael (AES) encryption
        enc = New AutoLib.Encryption.Symmetric(AutoLib.Encryption.Symmetric.Provider.Rijndael, True)

        ' Create key from password
        key = New AutoLib.Encryption.Data(password)

        ' get string as Base 64 data
        encryptedData = New Encryption.Data()
        ' The input is loaded through the Base64 property, mirroring the ToBase64 call that ends
        ' Encrypt.
        encryptedData.Base64 = StringValue

        ' Decrypt data
        decryptedData = enc.Decrypt(encryptedData, key)

        'Return decrypred string
        Return decryptedData.ToString()

    End Function

#End Region

#Region "Client File Paths, URLS"
    Public Shared Function ResolveUpdaterURL(ByVal URL As String, Optional URLExt As String = "skateservices/skateservices.asmx") As String

        Dim tURL As String = ""
        Dim lstrServicePath As String = URLExt
        Dim firstPos As Integer = 0
        Dim slashCt As Integer = 0

        ' An empty URLExt falls back to the same default as the optional parameter.
        If lstrServicePath = "" Then lstrServicePath = "skateservices/skateservices.asmx"

        ' Counts slashes up to the third one. firstPos ends at the third slash's index if there is
        ' one; otherwise it ends at -1.
        firstPos = URL.IndexOf("/")
        ' A URL starting with "/" gives firstPos 0, so the loop never runs and the else branch is
        ' taken.
        Do While firstPos > 0
            slashCt += 1
            If slashCt > 2 Then
                Exit Do
            End If
            firstPos = URL.IndexOf("/", firstPos + 1)
        Loop

        If slashCt = 3 Then
            ' assume web service reference has been provided
            tURL = URL.Substring(0, firstPos + 1) & lstrServicePath
        Else
            tURL = EnsureForwardSlash(URL) & lstrServicePath
        End If

        Return tURL

    End Function

    ''' <summary>
    ''' resolve Windows special folder references
    ''' in supplied path
    ''' </summary>
    ''' <remarks>
    ''' look for [key] at begin of path; strip and use
    ''' key to get folder path; append backslash
    ''' to end of returned value before adding remainder
    ''' of supplied path
    ''' </remarks>
    Public Shared Function ResolveKeyedPath(ByVal pPath As String) As String

        Dim folderKey As String = ""
        Dim folderPath As String = ""
        Dim EndPos As Integer = 0
        Dim remainderPath As String = ""
        Dim fullPath As String = ""

        ' Paths not starting with "[" are returned unchanged.
        If pPath.StartsWith("[") Then
            ' The closing bracket is searched from index 0. Because index 0 holds "[", any match
            ' is at least 1.
            EndPos = pPath.IndexOf("]")
            If EndPos > 0 Then
                folderKey = pPath.Substring(1, EndPos - 1)
                ' Keys are matched case-insensitively. An unknown or empty key leaves folderPath
                ' empty, so only the remainder is returned.
                Select Case folderKey.ToUpper
                    Case "APPLICATIONDATA"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.ApplicationData))
                    Case "COMMONAPPLICATIONDATA"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.CommonApplicationData))
                    Case "COMMONPROGRAMFILES"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.CommonProgramFiles))
                    Case "COOKIES"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.Cookies))
                    Case "DESKTOP"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.Desktop))
                    Case "DESKTOPDIRECTORY"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.DesktopDirectory))
                    Case "FAVORITES"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.Favorites))
                    Case "HISTORY"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.History))
                    Case "INTERNETCACHE"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.InternetCache))
                    Case "LOCALAPPLICATIONDATA"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.LocalApplicationData))
                    Case "MYCOMPUTER"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.MyComputer))
                    Case "MYDOCUMENTS"
                        ' MYDOCUMENTS and PERSONAL both resolve to the same special folder.
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.Personal))
                    Case "MYMUSIC"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.MyMusic))
                    Case "MYPICTURES"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.MyPictures))
                    Case "PERSONAL"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.Personal))
                    Case "PROGRAMFILES"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.ProgramFiles))
                    Case "PROGRAMFILESX86"
                        ' Is64BitSystem checks the running process. A 32-bit process on a 64-bit
                        ' OS therefore takes the Else branch.
                        If Is64BitSystem() Then
                            folderPath = "C:\Program Files (x86)\"
                        Else
                            folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.ProgramFiles))
                        End If
                    Case "PROGRAMS"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.Programs))
                    Case "RECENT"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.Recent))
                    Case "SENDTO"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.SendTo))
                    Case "STARTMENU"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.StartMenu))
                    Case "STARTUP"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.Startup))
                    Case "SYSTEM"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.System))
                    Case "TEMPLATES"
                        folderPath = EnsureBackSlash(Environment.GetFolderPath(SpecialFolder.Templates))
                End Select
            End If
            ' With no "]", EndPos is -1 and Substring(0) returns the whole original path.
            ' Otherwise, "[DESKTOP]\notes.txt" yields the desktop folder plus "notes.txt", without
            ' a doubled backslash.
            remainderPath = StripLeadingBackslash(pPath.Substring(EndPos + 1))
            fullPath = folderPath & remainderPath
        Else
            fullPath = pPath
        End If

        Return fullPath

    End Function
#End Region

#Region "64-bit System"

    ''' <summary>
    ''' True only when pointers are 8 bytes, which reflects the current process's bitness.
    ''' </summary>
    Public Shared Function Is64BitSystem() As Boolean
        If System.IntPtr.Size = 8 Then
            Return True
        Else : Return False
        End If
    End Function

#End Region

#Region "Folder Path Helpers"

    ''' <summary>
    ''' return parent directory for supplied path
    ''' </summary>
    Public Shared Function GetParentDirectory(ByVal TargetDir As String) As String

        Dim sReturn As String = ""
        Dim sTargetDir As String = ""
        Dim sParentDir As String = ""
        Dim oDir As DirectoryInfo = Nothing

        ' A Nothing TargetDir throws here. An empty one returns "".
        If TargetDir.Length = 0 Then
            sReturn = ""
        Else
            ' prepare
            sTargetDir = StripTrailingBackslash(TargetDir)
            ' exit if path not exist
            If Not Directory.Exists(sTargetDir) Then
                sReturn = ""
            Else
                ' get parent directory
                Try
                    ' If GetParent returns Nothing, ToString throws and the catch returns "".
                    oDir = Directory.GetParent(sTargetDir)
                    sParentDir = oDir.ToString
                    sReturn = EnsureBackSlash(sParentDir)
                Catch ex As Exception
                    sReturn = ""
                End Try
            End If
        End If

        Return sReturn

    End Function

#End Region

#Region "Data Type Conversion"

    ''' <summary>
    ''' Removes only one leading backslash, so "\\x" becomes "\x".
    ''' </summary>
    Public Shared Function StripLeadingBackslash(ByVal TargetPath As String) As String
        If TargetPath.Length = 0 Then Return ""
        If TargetPath.StartsWith("\") Then
            Return TargetPath.Substring(1)
        Else
            Return TargetPath
        End If
    End Function
    Public Shared Function StripTrailingBackslash(ByVal TargetPath As String) As String
        If TargetPath.Length = 0 Then Return ""
        If TargetPath.EndsWith("\") Then
            Return TargetPath.Substring(0, TargetPath.Length - 1)
        Else
            Return TargetPath
        End If
    End Function
    ''' <summary>
    ''' Treats year 1800 and earlier as unset. For example, an uninitialised Date (year 1) gives
    ''' False.
    ''' </summary>
    Public Shared Function ValidDate(ByVal pDate As Date) As Boolean
        If pDate.Year > 1800 Then
            Return True
        Else : Return False
        End If
    End Function

    Public Shared Function StringToBool(ByVal pStr As String) As Boolean
        Dim tStr As String
        Dim uStr As String

        ' A Nothing pStr throws here, because Trim runs outside any Try.
        tStr = pStr.Trim
        uStr = tStr.ToUpper

        Select Case uStr
            Case "YES", "Y", "TRUE", "1"
                Return True
            Case "NO", "N", "0", "FALSE"
                Return False
            ' Unrecognised text such as "maybe" maps to False, indistinguishable from an explicit
            ' "No".
            Case Else
                Return False
        End Select

    End Function

    Public Shared Function StringToInt(ByVal pStr As String) As Integer
        Dim rInt As Integer
        Try
            ' CInt accepts decimal text and rounds it, so "3.7" gives 4. Non-numeric, overflowing
            ' or Nothing input falls to the catch and returns 0.
            rInt = CInt(pStr.Trim)
            Return rInt
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function StringToShort(ByVal pStr As String) As Short
        Dim rShort As Short
        Try
            ' Values outside the Short range, such as "40000", overflow and return 0.
            rShort = CShort(pStr.Trim)
            Return rShort
        Catch ex As Exception
            Return 0
        End Try
    End Function
#End Region

#Region "Path Helpers"

    Public Shared Function GetFilename(ByVal Path As String) As String

        Dim pos1 As Integer
        Dim pos2 As Integer
        pos1 = Path.LastIndexOf("\")
        pos2 = Path.LastIndexOf("/")
        ' Uses whichever separator appears last, so "C:\dir/file.txt" gives "file.txt".
        If (pos2 > pos1) Then pos1 = pos2
        ' With no separator, pos1 is -1 and the whole string is returned. A trailing separator
        ' yields "".
        Return Path.Substring(pos1 + 1)

    End Function

#End Region

#Region "XML Helpers"

    Public Shared Function GetElementValue(ByRef pDoc As XmlDocument, ByVal pNodePath As String) As String

        Try
            ' Only the first XPath match is read. No match leaves Item(0) as Nothing, and the
            ' resulting exception returns "".
            Return pDoc.SelectNodes(pNodePath).Item(0).InnerText
        Catch ex As Exception
            Return ""
        End Try

    End Function

    Public Shared Function GetNodeValue(ByRef pNode As XmlNode, ByVal pIndex As Integer) As String

        Try
            ' An out-of-range index or a Nothing node is caught and returned as "".
            Return pNode.ChildNodes.Item(pIndex).InnerText
        Catch ex As Exception
            Return ""
        End Try

    End Function

#End Region

#Region "String Escapes"

    Public Shared Function EnsureBackSlash(ByVal pPath As String) As String
        ' In VB, Nothing compares equal to "", so null and empty input both return "". Callers
        ' appending a remainder then get just the remainder.
        If pPath = Nothing Then
            Return ""
        ElseIf pPath = "" Then
            Return ""
        ElseIf pPath(pPath.Length - 1) <> "\" Then
            Return pPath & "\"
        Else
            Return pPath
        End If
    End Function

    ''' <summary>
    ''' Same rules as EnsureBackSlash, but for "/". ResolveUpdaterURL uses it to join a host and a
    ''' service path.
    ''' </summary>
    Public Shared Function EnsureForwardSlash(ByVal pPath As String) As String
        If pPath = Nothing Then
            Return ""
        ElseIf pPath = "" Then
            Return ""
        ElseIf pPath(pPath.Length - 1) <> "/" Then
            Return pPath & "/"
        Else
            Return pPath
        End If
    End Function

#End Region

End Class
