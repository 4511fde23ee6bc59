' Shared helpers on a class that cannot be instantiated because its constructor is private. They
' cover text-to-number and text-to-boolean conversion with fallback values, building SQL literal
' text by quoting, doubling apostrophes and returning null for empty dates, and splitting or
' normalising file paths. They also read text from XML nodes and convert between images, files and
' byte arrays. Several helpers catch errors and return "", 0 or Nothing, so callers cannot tell a
' failure from a genuine empty or zero result.
Imports System.Data.SqlClient
Public Class Utilities
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Returns the default 36-character hyphenated form of a new Guid, or "" if anything throws.
    ''' </summary>
    Public Shared Function GetNewGUIDString() As String
        Dim lstrRV As String = ""

        Try
            lstrRV = System.Guid.NewGuid.ToString
        Catch ex As Exception
        End Try
        Return lstrRV
    End Function
    ''' <summary>
    ''' Always re-encodes as JPEG, whatever the source format, so the bytes are lossy and any
    ''' transparency is lost.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByRef pImage As Image) As Byte()
        Dim ms As New System.IO.MemoryStream

        pImage.Save(ms, Imaging.ImageFormat.Jpeg)
        Return ms.ToArray()
    End Function
    ''' <summary>
    ''' The MemoryStream is deliberately not closed, because an Image created from a stream needs
    ''' that stream for as long as the image is in use.
    ''' </summary>
    Public Shared Function ByteArrayToImage(ByRef pByteArray() As Byte) As System.Drawing.Image
        Dim lImage As System.Drawing.Image
        Dim ms As System.IO.MemoryStream

        ms = New System.IO.MemoryStream(pByteArray, 0, pByteArray.Length)
        lImage = Image.FromStream(ms, True)
        Return lImage
    End Function
    ''' <summary>
    ''' Keeps each single character that IsNumeric accepts and drops the rest, so "AB12C3" gives
    ''' "123". Nothing and "" both return "".
    ''' </summary>
    Public Shared Function StripNumeric(ByVal pNum As String) As String
        Dim lintCount As Integer = 0
        Dim lstrTemp As String = ""
        Dim lstrRV As String = ""

        If pNum Is Nothing Then
            Return ""
        End If
        If pNum.Length = 0 Then
            Return ""
        End If

        For lintCount = 0 To (pNum.Length - 1)
            lstrTemp = pNum.Substring(lintCount, 1)
            If IsNumeric(lstrTemp) Then
                lstrRV = lstrRV & lstrTemp
            End If
        Next

        Return lstrRV
    End Function
    ''' <summary>
    ''' The only test is Year above 1900: the default Date (year 1) and any date in 1900 give False,
    ''' 1901 onward gives True, and there is no upper limit.
    ''' </summary>
    Public Shared Function ValidDate(ByVal pDate As Date) As Boolean
        If pDate.Year > 1900 Then Return True

        Return False
    End Function
    ''' <summary>
    ''' On Error Resume Next lets a Nothing reader or a failing Close pass silently; ByRef lets the
    ''' caller's variable be set to Nothing.
    ''' </summary>
    Public Shared Sub CloseDataReader(ByRef pDR As SqlClient.SqlDataReader)
        On Error Resume Next

        pDR.Close()
        pDR = Nothing
    End Sub
    ''' <summary>
    ''' The text is trimmed and compared case-insensitively, and anything unrecognised, including
    ''' "", gives False, the same as the explicit false words.
    ''' </summary>
    Public Shared Function StringToBool(ByVal pStr As String) As Boolean
        Dim lstrStr As String = pStr.Trim
        Dim lstrUpper As String = lstrStr.ToUpper

        Select Case lstrUpper
            Case "Y", "YES", "1", "TRUE"
                Return True
            Case "N", "NO", "0", "FALSE"
                Return False
        End Select
        Return False
    End Function
    ''' <summary>
    ''' CInt on a string rounds fractions to the nearest even value, so "2.5" gives 2 and "3.5"
    ''' gives 4. Non-numeric or out-of-range text gives 0.
    ''' </summary>
    Public Shared Function StringToInt(ByVal pStr As String) As Integer
        Dim lstrStr As String = pStr.Trim
        Dim lintTemp As Integer
        Try
            lintTemp = CInt(lstrStr)
            Return lintTemp
        Catch ex As Exception
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Same as StringToInt but limited to the Short range, so "40000" returns 0.
    ''' </summary>
    Public Shared Function StringToShort(ByVal pStr As String) As Short
      Dim lstrStr As String = pStr.Trim
      Dim lShortTemp As Short
      Try
         lShortTemp = CShort(lstrStr)
         Return lShortTemp
      Catch ex As Exception
      End Try
      Return 0
   End Function

   ''' <summary>
   ''' Groups track folders by thousands under the base path. With base "C:\Data", track 12345 gives
   ''' "C:\Data\12000\12345\", 1000 gives "C:\Data\1000\1000\", and 42 gives "C:\Data\0000\42\". An
   ''' empty base returns "". When pCreateDir is set, CreateDirectory also creates any missing
   ''' parent folders.
   ''' </summary>
   Public Shared Function BuildTrackNoPath(ByVal pBasePath As String, ByVal pTrackNo As Integer, Optional ByVal pCreateDir As Boolean = False) As String
        Dim lstrTrack As String = pTrackNo.ToString
        Dim lstrPath As String = EnsureBackSlash(pBasePath)
        If lstrPath = "" Then Return ""

        If lstrTrack.Length < 4 Then
            lstrPath = lstrPath & "0000\" & lstrTrack & "\"
        Else
            lstrPath = lstrPath & lstrTrack.Substring(0, lstrTrack.Length - 3) & "000\" & lstrTrack & "\"
        End If
        If pCreateDir Then
            If Not IO.Directory.Exists(lstrPath) Then
                IO.Directory.CreateDirectory(lstrPath)
            End If
        End If
        Return lstrPath
    End Function
    ''' <summary>
    ''' Returns the quoted texts '1' or '0', not bare numbers.
    ''' </summary>
    Public Shared Function FormatDBBoolean(ByVal pFlg As Boolean) As String
        If pFlg Then
            Return "'1'"
        Else
            Return "'0'"
        End If
    End Function
    ''' <summary>
    ''' Doubles each apostrophe and wraps the result in apostrophes, so O'Neil becomes 'O''Neil'.
    ''' </summary>
    Public Shared Function FormatDBString(ByVal pStr As String) As String
        Dim lstrRV As String

        lstrRV = Replace(pStr, "'", "''")
        lstrRV = "'" & lstrRV & "'"
        Return lstrRV
    End Function
    ''' <summary>
    ''' Truncation happens before apostrophes are doubled, so the limit applies to the stored text.
    ''' For example, "it's" with length 3 becomes 'it'''. Nothing or "" gives ''.
    ''' </summary>
    Public Shared Function FormatDBStringLength(ByVal stringValue As String, ByVal stringLength As Integer) As String
        If String.IsNullOrEmpty(stringValue) Then Return "''"

        If stringValue.Length > stringLength Then
            stringValue = stringValue.Substring(0, stringLength)
        End If

        Dim rv As String = Replace(stringValue, "'", "''")
        Return "'" & rv & "'"
    End Function
    ''' <summary>
    ''' Doubles apostrophes without adding the surrounding quotes, for callers that add the quotes
    ''' themselves.
    ''' </summary>
    Public Shared Function EscapeQuotes(ByVal pStr As String) As String
        Return Replace(pStr, "'", "''")
    End Function
    ''' <summary>
    ''' Comparing with Nothing means the default Date, which the Year = 1 test already covers, so
    ''' any year-1 value yields SQL null. Otherwise the result is the 24-hour time, e.g. 14:05:09
    ''' becomes '140509'.
    ''' </summary>
    Public Shared Function FormatVCTime(ByVal pDate As Date) As String
        If pDate = Nothing Or pDate.Year = 1 Then Return "null"

        Return "'" & Format(pDate, "HHmmss") & "'"
    End Function
    ''' <summary>
    ''' Same year-1 rule as FormatVCTime, with the date written as eight digits: year, month, day.
    ''' </summary>
    Public Shared Function FormatVCDate(ByVal pDate As Date) As String
        If pDate = Nothing Or pDate.Year = 1 Then Return "null"

        Return "'" & Format(pDate, "yyyyMMdd") & "'"
    End Function
    ''' <summary>
    ''' Writes the month first; in a .NET custom format the slash becomes the current culture's date
    ''' separator, and HH gives 24-hour time.
    ''' </summary>
    Public Shared Function FormatDBDate(ByVal pDate As Date, Optional ByVal pIncludeTime As Boolean = True) As String
        If pDate = Nothing Or pDate.Year = 1 Then Return "null"

        If pIncludeTime Then Return "'" & Format(pDate, "MM/dd/yyyy HH:mm:ss") & "'"
        Return "'" & Format(pDate, "MM/dd/yyyy") & "'"
    End Function
    ''' <summary>
    ''' Takes the text after whichever separator, backslash or slash, comes last, so "a/b\c.txt"
    ''' gives "c.txt". With no separator, p is -1 and the whole string comes back; a trailing
    ''' separator gives "".
    ''' </summary>
    Public Shared Function GetFilename(ByVal Path As String) As String
        Dim p As Integer
        Dim sstr1 As String
        Dim sstr2 As String

        p = Path.LastIndexOf("\")
        sstr1 = Path.LastIndexOf("/")
        sstr2 = Path
        If sstr1 > p Then
            p = sstr1
        End If
        sstr1 = Path.Substring(p + 1)
        Return sstr1
    End Function
    ''' <summary>
    ''' A path ending in a separator is returned unchanged; otherwise everything before the last
    ''' separator, so "C:\dir\file.txt" gives "C:\dir".
    ''' </summary>
    Public Shared Function GetDirectory(ByVal Path As String) As String
        Dim p As Integer
        Dim lstrRV As String
        Dim sstr1 As String

        p = Path.LastIndexOf("\")
        sstr1 = Path.LastIndexOf("/")
        If Path.EndsWith("\") Then
            Return Path
        End If
        If Path.EndsWith("/") Then
            Return Path
        End If

        If sstr1 > p Then
            p = sstr1
        End If
        lstrRV = Path.Substring(0, p)
        Return lstrRV
    End Function
    ''' <summary>
    ''' Returns the text of the first node matching the XPath; no match or an invalid path gives "".
    ''' </summary>
    Public Shared Function GetElementValue(ByRef pDoc As Xml.XmlDocument, ByVal pNodePath As String) As String
        Dim nl As Xml.XmlNodeList
        Dim lstrRV As String

        Try
            nl = pDoc.SelectNodes(pNodePath)
            lstrRV = nl.Item(0).InnerText
            Return lstrRV
        Catch ex As Exception
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Indexes all child nodes, not only elements, so a position matches element order only when no
    ''' text or comment nodes sit between them. An index out of range gives "".
    ''' </summary>
    Public Shared Function GetNodeValue(ByRef pNode As Xml.XmlNode, ByVal pIndex As Integer) As String
        Dim lstrRV As String

        Try
            lstrRV = pNode.ChildNodes.Item(pIndex).InnerText
            Return lstrRV
        Catch ex As Exception
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' FileShare.ReadWrite allows opening a file that another process has open for writing. On any
    ''' failure, the function ends without a Return and yields Nothing.
    ''' </summary>
    Public Shared Function GetFileBuffer(ByVal pFile As String) As Byte()
        Dim lBuffer() As Byte
        Dim lStream As System.IO.Stream = Nothing
        Try
            lStream = System.IO.File.Open(pFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
            ReDim lBuffer(lStream.Length - 1)
            With lStream
                .Read(lBuffer, 0, lStream.Length)
                .Close()
            End With
            ' Clearing the reference after the explicit Close keeps the Finally block from closing
            ' the stream a second time.
            lStream = Nothing
            Return lBuffer
        Catch ex As Exception
        Finally
            If lStream IsNot Nothing Then lStream.Close()
        End Try
    End Function
    ''' <summary>
    ''' In VB string comparison, Nothing equals "", so both return "". Otherwise a backslash is
    ''' added only when the last character is not already one, so "C:\Data" becomes "C:\Data\".
    ''' </summary>
    Public Shared Function EnsureBackSlash(ByVal pPath As String) As String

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
    ''' Same rule as EnsureBackSlash, but with a forward slash, so "files/x" becomes "files/x/".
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
End Class
