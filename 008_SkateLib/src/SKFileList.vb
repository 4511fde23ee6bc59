' Keeps a growable list of SKFileInfo entries and turns it into, or fills it from, an XML payload.
' The payload has a header (source, payload type, producer version, date) and a FileList holding
' one File element per entry. GetXMLOutput writes each File's children in a fixed order, and
' LoadXMLDoc reads them back by position rather than by name, so both sides must keep the same
' order. Loading appends to whatever the list already holds. Neither the Version string nor
' FileBuffer is written or read, only the four numeric version parts.
Imports System.Xml
Public Class SKFileList
#Region "Constants"
    ''' <summary>
    ''' These element names must stay in step with PATH_FILE, which LoadXMLDoc uses to find the File
    ''' elements that GetXMLOutput writes.
    ''' </summary>
    Private ELEMENT_PAYLOAD As String = "Payload"
    Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"
    Private ELEMENT_PAYLOADTYPE As String = "PayloadType"
    Private ELEMENT_SOURCEVERSION As String = "SourceVersion"
    Private ELEMENT_PAYLOADDATE As String = "PayloadDate"
    Private ELEMENT_FILELIST As String = "FileList"
    Private ELEMENT_FILE As String = "File"
    Private ELEMENT_FILENAME As String = "FileName"
    Private ELEMENT_FILESIZE As String = "FileSize"
    Private ELEMENT_VERSIONMAJOR As String = "VersionMajor"
    Private ELEMENT_VERSIONMINOR As String = "VersionMinor"
    Private ELEMENT_VERSIONREVISION As String = "VersionRevision"
    Private ELEMENT_VERSIONBUILD As String = "VersionBuild"
    Private ELEMENT_TIMESTAMP As String = "TimeStamp"
    Private ELEMENT_REQUIRED As String = "Required"
    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
    Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"
    Private PATH_FILE As String = "/Payload/FileList/File"
#End Region
#Region "Variables"
    ''' <summary>
    ''' Stays Nothing until the first Add; Count and Item turn the resulting exceptions into 0 and
    ''' Nothing.
    ''' </summary>
    Private maFiles() As SKFileInfo
    Private mflgRunAsLocal As Boolean = False
    Private mobjDBConn As SqlClient.SqlConnection
    Private mobjLog As Logger
    Private mstrVersion As String = ""
#End Region
    Public Sub New()

    End Sub
    Public Sub New(ByRef pConn As SqlClient.SqlConnection, ByRef pLog As Logger, ByVal pRunAsLocal As Boolean)
        mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
        mobjLog = pLog
    End Sub
#Region "Properties"
    ''' <summary>
    ''' Returns the array length, or 0 before the first Add, when reading Length on the Nothing
    ''' array throws and is caught.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Dim lintIdx As Integer
            Try
                lintIdx = maFiles.Length
            Catch ex As Exception
                lintIdx = 0
            End Try
            Return lintIdx
        End Get
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' ReDim Preserve sets the upper bound to the old count, so the array grows by exactly one.
    ''' With 3 entries, the bounds become 0 to 3 and slot 3 gets a new empty SKFileInfo.
    ''' </summary>
    Public Function Add() As SKFileInfo
        Dim intIdx As Integer = Count()

        ReDim Preserve maFiles(intIdx)
        maFiles(intIdx) = New SKFileInfo
        Add = maFiles(intIdx)
    End Function
    ''' <summary>
    ''' Stores the caller's object itself, so later changes through either reference appear in the
    ''' list. Nothing is replaced with a new empty entry, so no slot ever holds Nothing.
    ''' </summary>
    Public Function Add(ByVal pFile As SKFileInfo) As SKFileInfo
        Dim intIdx As Integer = Count()

        ReDim Preserve maFiles(intIdx)
        If Not pFile Is Nothing Then
            maFiles(intIdx) = pFile
        Else
            maFiles(intIdx) = New SKFileInfo
        End If
        Add = maFiles(intIdx)
    End Function
    ''' <summary>
    ''' An index outside the list, or any index while the list is empty, gives Nothing instead of an
    ''' exception.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As SKFileInfo
        Dim lobjRV As SKFileInfo

        Try
            lobjRV = maFiles(Index)
        Catch ex As Exception
            lobjRV = Nothing
        End Try
        Item = lobjRV
    End Function
    ''' <summary>
    ''' Builds the document in a MemoryStream through a UTF-8 writer and decodes the bytes back into
    ''' a string. The header carries fixed source and type texts, the running application's
    ''' ProductVersion, and the current local time formatted by the current culture.
    ''' </summary>
    Public Function GetXMLOutput() As String
        Dim lintIdx As Integer = 0
        Dim lobjWriter As XmlTextWriter
        Dim lstream As New System.IO.MemoryStream
        Dim lstrOutput As String = ""
        Dim objFile As SKFileInfo
        Dim lbBuffer() As Byte

        lobjWriter = New XmlTextWriter(lstream, New System.Text.UTF8Encoding())
        ' Passing True adds standalone="yes" to the XML declaration.
        lobjWriter.WriteStartDocument(True)
        ' These line breaks are only for readability. XmlDocument drops such whitespace by default
        ' when loading, so LoadXMLDoc's positional child reads still land on elements.
        lobjWriter.WriteWhitespace(vbCrLf)

        'Write Payload Header
        lobjWriter.WriteStartElement(ELEMENT_PAYLOAD)
        lobjWriter.WriteWhitespace(vbCrLf)
        lobjWriter.WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateLib")
        lobjWriter.WriteWhitespace(vbCrLf)
        lobjWriter.WriteElementString(ELEMENT_PAYLOADTYPE, "UpdateFileList")
        lobjWriter.WriteWhitespace(vbCrLf)
        lobjWriter.WriteElementString(ELEMENT_SOURCEVERSION, Application.ProductVersion.ToString)
        lobjWriter.WriteWhitespace(vbCrLf)
        lobjWriter.WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
        lobjWriter.WriteWhitespace(vbCrLf)

        'Start File List
        lobjWriter.WriteStartElement(ELEMENT_FILELIST)
        lobjWriter.WriteWhitespace(vbCrLf)
        If Count() > 0 Then
            For lintIdx = 0 To (Count() - 1)
                objFile = Item(lintIdx)
                lobjWriter.WriteStartElement(ELEMENT_FILE)
                lobjWriter.WriteWhitespace(vbCrLf)
                lobjWriter.WriteElementString(ELEMENT_FILENAME, objFile.FileName)
                lobjWriter.WriteWhitespace(vbCrLf)
                lobjWriter.WriteElementString(ELEMENT_FILESIZE, objFile.FileSize.ToString)
                lobjWriter.WriteWhitespace(vbCrLf)
                lobjWriter.WriteElementString(ELEMENT_VERSIONMAJOR, objFile.VersionMajor.ToString)
                lobjWriter.WriteWhitespace(vbCrLf)
                lobjWriter.WriteElementString(ELEMENT_VERSIONMINOR, objFile.VersionMinor.ToString)
                lobjWriter.WriteWhitespace(vbCrLf)
                lobjWriter.WriteElementString(ELEMENT_VERSIONREVISION, objFile.VersionRevision.ToString)
                lobjWriter.WriteWhitespace(vbCrLf)
                lobjWriter.WriteElementString(ELEMENT_VERSIONBUILD, objFile.VersionBuild.ToString)
                lobjWriter.WriteWhitespace(vbCrLf)
                ' An unset or early timestamp (year 1900 or before) becomes an empty element,
                ' which IsDate rejects on load, leaving that entry's TimeStamp at its default.
                If Utilities.ValidDate(objFile.TimeStamp) Then
                    lobjWriter.WriteElementString(ELEMENT_TIMESTAMP, objFile.TimeStamp.ToString)
                Else
                    lobjWriter.WriteElementString(ELEMENT_TIMESTAMP, "")
                End If
                lobjWriter.WriteWhitespace(vbCrLf)
                ' Boolean.ToString gives "True" or "False", both of which StringToBool maps back
                ' correctly.
                lobjWriter.WriteElementString(ELEMENT_REQUIRED, objFile.Required.ToString)
                lobjWriter.WriteWhitespace(vbCrLf)
                lobjWriter.WriteEndElement() 'End File element
                lobjWriter.WriteWhitespace(vbCrLf)
            Next lintIdx
        End If
        lobjWriter.WriteEndElement() 'End FileList element
        lobjWriter.WriteWhitespace(vbCrLf)
        lobjWriter.WriteEndElement() 'End Payload Header
        lobjWriter.WriteWhitespace(vbCrLf)
        lobjWriter.WriteEndDocument()
        ' Flushing pushes any buffered output into the stream before its length is taken and its
        ' bytes are read.
        lobjWriter.Flush()
        ReDim lbBuffer(lstream.Length - 1)
        ' Writing left the position at the end, so it is reset to 0 before copying every byte into
        ' lbBuffer.
        lstream.Seek(0, IO.SeekOrigin.Begin)
        lstream.Read(lbBuffer, 0, lstream.Length)
        ' The parameterless UTF8Encoding writes no BOM, so the text starts at "<?xml". Decoding as
        ' UTF-8 matches the writer, so non-ASCII names survive.
        lstrOutput = System.Text.Encoding.UTF8.GetString(lbBuffer, 0, lbBuffer.Length)
        ' Closing the writer also closes the MemoryStream, so this has to come after the bytes are
        ' decoded.
        lobjWriter.Close()
        GetXMLOutput = lstrOutput
    End Function
    ''' <summary>
    ''' Returns False for an empty string or text that does not parse; otherwise returns
    ''' LoadXMLDoc's result, and any entries it adds are appended to the existing list.
    ''' </summary>
    Public Function LoadXML(ByVal pXMLString As String) As Boolean
        If pXMLString.Length = 0 Then
            Return False
        End If
        Dim lDoc As System.Xml.XmlDocument
        Try
            lDoc = New System.Xml.XmlDocument
            ' With no resolver, parsing does not fetch external DTDs or entities.
            lDoc.XmlResolver = Nothing
            lDoc.LoadXml(pXMLString)
        Catch ex As Exception
            Return False
        End Try
        Return LoadXMLDoc(lDoc)
    End Function
    ''' <summary>
    ''' Each File node is appended with Add before its children are read by index 0 to 7. A missing
    ''' child reads as "", which gives 0, False, or an unchanged TimeStamp. For example, if a File
    ''' listed TimeStamp second, index 1 would hold the date text, StringToInt would fail on it, and
    ''' FileSize would become 0. An exception part way through returns False, but the entries
    ''' already added stay in the list.
    ''' </summary>
    Private Function LoadXMLDoc(ByVal pDoc As System.Xml.XmlDocument) As Boolean
        Dim lnList As System.Xml.XmlNodeList
        Dim nd As System.Xml.XmlNode
        Dim lstrTemp As String = ""
        Dim lFile As SKFileInfo
        Dim lbRV As Boolean = False

        Try
            ' If no node matches this path, the loop is skipped and the result is True with
            ' nothing added; the header elements are not checked.
            lnList = pDoc.SelectNodes(PATH_FILE)
            For Each nd In lnList
                lFile = Add()

                lFile.FileName = Utilities.GetNodeValue(nd, 0)
                lstrTemp = Utilities.GetNodeValue(nd, 1)
                lFile.FileSize = Utilities.StringToInt(lstrTemp)

                lstrTemp = Utilities.GetNodeValue(nd, 2)
                lFile.VersionMajor = Utilities.StringToInt(lstrTemp)

                lstrTemp = Utilities.GetNodeValue(nd, 3)
                lFile.VersionMinor = Utilities.StringToInt(lstrTemp)

                lstrTemp = Utilities.GetNodeValue(nd, 4)
                lFile.VersionRevision = Utilities.StringToInt(lstrTemp)

                lstrTemp = Utilities.GetNodeValue(nd, 5)
                lFile.VersionBuild = Utilities.StringToInt(lstrTemp)

                lstrTemp = Utilities.GetNodeValue(nd, 6)
                If IsDate(lstrTemp) Then
                    ' The IsDate check lets this implicit String-to-Date conversion, which uses
                    ' the current culture, succeed rather than throw.
                    lFile.TimeStamp = lstrTemp
                End If

                lstrTemp = Utilities.GetNodeValue(nd, 7)
                lFile.Required = Utilities.StringToBool(lstrTemp)


            Next
            ' Reached only when every File node has been processed.
            lbRV = True
        Catch ex As Exception
            lbRV = False
        End Try
        Return lbRV
    End Function
#End Region

End Class
