' Keeps a growable array of SKFileInfo entries and converts it to and from a "Payload" XML
' document. GetXMLOutput writes header elements, then one File element per entry with eight
' children in a fixed order. LoadXML parses a string, and LoadXMLDoc reads each File's children by
' position, appending entries through Add. Loading adds to any entries already held rather than
' replacing them.
Imports System.Xml

Public Class SKFileList

    ' XML file generated to define files to update to an install

    Private ELEMENT_PAYLOAD As String = "Payload"                           ' <Payload> element
    Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"               ' <PayloadSource> element
    Private ELEMENT_PAYLOADTYPE As String = "PayloadType"                   ' <PayloadType> element
    Private ELEMENT_SOURCEVERSION As String = "SourceVersion"               ' <SourceVersion> element
    Private ELEMENT_PAYLOADDATE As String = "PayloadDate"                   ' <PayloadDate> element
    Private ELEMENT_FILELIST As String = "FileList"                         ' <FileList> element
    Private ELEMENT_FILE As String = "File"                                 ' <File> element
    Private ELEMENT_FILENAME As String = "FileName"                         ' <FileName> element
    Private ELEMENT_FILESIZE As String = "FileSize"                         ' <FileSize> element
    Private ELEMENT_VERSIONMAJOR As String = "VersionMajor"                 ' <VersionMajor> element
    Private ELEMENT_VERSIONMINOR As String = "VersionMinor"                 ' <VersionMinor> element
    Private ELEMENT_VERSIONREVISION As String = "VersionRevision"           ' <VersionRevision> element
    Private ELEMENT_VERSIONBUILD As String = "VersionBuild"                 ' <VersionBuild> element
    Private ELEMENT_TIMESTAMP As String = "TimeStamp"                       ' <TimeStamp> element
    Private ELEMENT_REQUIRED As String = "Required"                         ' <Required> element

    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"         ' /Payload/PayloadSource path
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"             ' /Payload/PayloadType path
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"         ' /Payload/SourceVersion path
    Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"             ' /Payload/PayloadDate path
    ''' <summary>
    ''' Absolute path, so LoadXMLDoc finds File elements only when the root element is Payload.
    ''' </summary>
    Private PATH_FILE As String = "/Payload/FileList/File"                  ' /Payload/FileList/File path

    ''' <summary>
    ''' Nothing until the first Add. Count relies on that to report zero.
    ''' </summary>
    Private maFiles() As SKFileInfo                                         ' Array of files.
    Private mflgRunAsLocal As Boolean = False                               ' True tells executable we are running as a local machine.
    Private mobjLog As AutoLib.Logger                                       ' Log object variable.
    Private mstrVersion As String = ""                                      ' Version of the payload.

    Public Sub New()

    End Sub
    Public Sub New(ByRef pLog As AutoLib.Logger, ByVal pRunAsLocal As Boolean)
        mflgRunAsLocal = pRunAsLocal
        mobjLog = pLog
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                ' Length on a Nothing array throws, which the Catch turns into 0 for an empty
                ' list.
                Count = maFiles.Length

            Catch ex As Exception
                Count = 0
            End Try

        End Get
    End Property

    Public Function Add() As SKFileInfo

        Dim mintX As Integer

        mintX = Count
        ' Grows the array by one slot. With Count = 3, ReDim Preserve maFiles(3) gives four
        ' elements and the new entry goes in index 3. Every add copies the whole array.
        ReDim Preserve maFiles(mintX)
        maFiles(mintX) = New SKFileInfo()
        Add = maFiles(mintX)

    End Function
    Public Function Add(ByVal pFile As SKFileInfo) As SKFileInfo

        Dim mintX As Integer

        mintX = Count
        ReDim Preserve maFiles(mintX)
        ' A Nothing argument is replaced with a fresh entry, so Add never leaves an empty slot.
        If Not pFile Is Nothing Then
            maFiles(mintX) = pFile
        Else
            maFiles(mintX) = New SKFileInfo()
        End If
        Add = maFiles(mintX)

    End Function
    Public Function Item(ByVal Index As Integer) As SKFileInfo
        Try
            ' An out-of-range index, or a list with no entries, returns Nothing instead of
            ' throwing.
            Item = maFiles(Index)
        Catch ex As Exception
            Item = Nothing
        End Try
    End Function

#Region "Read/Write the XML equivilent of this class"

    ' Each file entry holds the following in the xml
    '<VersionMajor> integer </VersionMajor>
    '<VersionMinor> integer </VersionMinor>
    '<VersionRevision> integer </VersionRevision>
    '<VersionBuild> integer </VersionBuild>
    '<TimeStamp> DateTime </TimeStamp>
    '<Required> boolean </Required>

    Public Function GetXMLOutput() As String
        Dim i As Integer = 0
        Dim mobjMemStream As New IO.MemoryStream
        Dim mobjWriter As XmlTextWriter
        Dim mobjInfo As SKFileInfo
        Dim b() As Byte

        ' The parameterless UTF8Encoding writes no byte-order mark, so the returned string does
        ' not start with one.
        mobjWriter = New XmlTextWriter(mobjMemStream, New System.Text.UTF8Encoding())
        ' True adds standalone="yes" to the XML declaration.
        mobjWriter.WriteStartDocument(True)
        ' The writer uses no indentation setting, so these explicit CRLF writes are what put each
        ' element on its own line.
        mobjWriter.WriteWhitespace(vbCrLf)
        mobjWriter.WriteStartElement(ELEMENT_PAYLOAD)
        mobjWriter.WriteWhitespace(vbCrLf)
        mobjWriter.WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateLib")
        mobjWriter.WriteWhitespace(vbCrLf)
        mobjWriter.WriteElementString(ELEMENT_PAYLOADTYPE, "UpdateFileList")
        mobjWriter.WriteWhitespace(vbCrLf)
        ' The version of the running application, not of any listed file.
        mobjWriter.WriteElementString(ELEMENT_SOURCEVERSION, Application.ProductVersion.ToString)
        mobjWriter.WriteWhitespace(vbCrLf)
        ' Uses the current culture's date format.
        mobjWriter.WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
        mobjWriter.WriteWhitespace(vbCrLf)
        mobjWriter.WriteStartElement(ELEMENT_FILELIST)
        mobjWriter.WriteWhitespace(vbCrLf)
        If Me.Count > 0 Then
            For i = 0 To Me.Count - 1
                mobjInfo = Me.Item(i)
                mobjWriter.WriteStartElement(ELEMENT_FILE)
                mobjWriter.WriteWhitespace(vbCrLf)
                mobjWriter.WriteElementString(ELEMENT_FILENAME, mobjInfo.FileName)
                mobjWriter.WriteWhitespace(vbCrLf)
                mobjWriter.WriteElementString(ELEMENT_FILESIZE, mobjInfo.FileSize.ToString)
                mobjWriter.WriteWhitespace(vbCrLf)
                mobjWriter.WriteElementString(ELEMENT_VERSIONMAJOR, mobjInfo.VersionMajor.ToString)
                mobjWriter.WriteWhitespace(vbCrLf)
                mobjWriter.WriteElementString(ELEMENT_VERSIONMINOR, mobjInfo.VersionMinor.ToString)
                mobjWriter.WriteWhitespace(vbCrLf)
                mobjWriter.WriteElementString(ELEMENT_VERSIONREVISION, mobjInfo.VersionRevision.ToString)
                mobjWriter.WriteWhitespace(vbCrLf)
                mobjWriter.WriteElementString(ELEMENT_VERSIONBUILD, mobjInfo.VersionBuild.ToString)
                mobjWriter.WriteWhitespace(vbCrLf)
                ' An invalid timestamp is still written as an empty element. This keeps every File
                ' at eight children, so LoadXMLDoc's positional reads stay aligned.
                If ValidDate(mobjInfo.TimeStamp) Then
                    ' Written in the current culture's format. LoadXMLDoc parses it back with
                    ' IsDate and CDate, which also use the current culture, so a round trip
                    ' depends on both sides using the same culture.
                    mobjWriter.WriteElementString(ELEMENT_TIMESTAMP, mobjInfo.TimeStamp.ToString)
                Else
                    mobjWriter.WriteElementString(ELEMENT_TIMESTAMP, "")
                End If
                mobjWriter.WriteWhitespace(vbCrLf)
                ' Boolean.ToString writes "True" or "False".
                mobjWriter.WriteElementString(ELEMENT_REQUIRED, mobjInfo.Required.ToString)
                mobjWriter.WriteWhitespace(vbCrLf)
                mobjWriter.WriteEndElement()
                mobjWriter.WriteWhitespace(vbCrLf)
            Next
        End If
        ' Closes FileList. The next WriteEndElement closes Payload.
        mobjWriter.WriteEndElement()
        mobjWriter.WriteWhitespace(vbCrLf)
        mobjWriter.WriteEndElement()
        mobjWriter.WriteWhitespace(vbCrLf)
        mobjWriter.WriteEndDocument()
        mobjWriter.Flush()
        ' Sizes the buffer to exactly the stream length, so index Length - 1 is the last byte.
        ReDim b(mobjMemStream.Length - 1)
        '--- Leave null terminator out, accept the slight loss in file size.
        mobjMemStream.Seek(0, IO.SeekOrigin.Begin)

        ' Reads back everything written, starting from the rewound position.
        mobjMemStream.Read(b, 0, mobjMemStream.Length)
        ' Decodes the UTF-8 bytes back into a string, matching the encoding the writer used.
        GetXMLOutput = Text.Encoding.UTF8.GetString(b, 0, b.Length)

        ' Closing the writer also closes the memory stream under it, so this must come after the
        ' read.
        mobjWriter.Close()

    End Function
    Public Function LoadXML(ByVal pXMLString As String) As Boolean
        '---
        '--- Load our array from XML. Pass over the initial call, get to LoadXMLDoc.
        '---
        '--- Inputs:   pXMLString  As String, XML string to decode.
        '--- Outputs:  Returns true if successful, false otherwise.
        '---


        Dim mXMLDoc As XmlDocument

        ' An empty string fails at once without touching the array.
        If pXMLString.Length = 0 Then Return False
        Try
            mXMLDoc = New XmlDocument()
            ' With no resolver, external DTDs or entities referenced by the text are not fetched.
            mXMLDoc.XmlResolver = Nothing
            mXMLDoc.LoadXml(pXMLString)
        Catch ex As Exception
            Return False
        End Try

        ' A parse failure has already returned False with the array unchanged. Only a well-formed
        ' document reaches the appending step.
        Return LoadXMLDoc(mXMLDoc)

    End Function
    Private Function LoadXMLDoc(ByVal pDoc As XmlDocument) As Boolean
        Dim mNodeList As XmlNodeList
        Dim mNode As XmlNode
        Dim mstrWork As String = ""
        Dim mobjInfo As SKFileInfo

        Try
            '--- Get our list of File nodes.
            mNodeList = pDoc.SelectNodes(PATH_FILE)

            For Each mNode In mNodeList
                '--- Add an entry to our array.
                mobjInfo = Add()
                '--- Get the values.
                mobjInfo.FileName = GetNodeValue(mNode, 0)
                mstrWork = GetNodeValue(mNode, 1)
                mobjInfo.FileSize = StringToInt(mstrWork)

                '********MUST CORRESPOND TO ORDER THAT GETXMLOUTPUT WRITES***********
                mstrWork = GetNodeValue(mNode, 2)
                ' Sets the part fields directly, so Version stays "" on entries loaded from XML.
                mobjInfo.VersionMajor = StringToInt(mstrWork)
                mstrWork = GetNodeValue(mNode, 3)
                mobjInfo.VersionMinor = StringToInt(mstrWork)
                mstrWork = GetNodeValue(mNode, 4)
                mobjInfo.VersionRevision = StringToInt(mstrWork)
                mstrWork = GetNodeValue(mNode, 5)
                mobjInfo.VersionBuild = StringToInt(mstrWork)
                mstrWork = GetNodeValue(mNode, 6)
                ' An empty or unparsable timestamp leaves TimeStamp at its Date default.
                If IsDate(mstrWork) Then mobjInfo.TimeStamp = CDate(mstrWork)
                mstrWork = GetNodeValue(mNode, 7)
                mobjInfo.Required = StringToBool(mstrWork)
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
