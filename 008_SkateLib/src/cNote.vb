' Represents one note (a GUID ID, an integer type ID, a user ID, a subject and a body) and
' converts it to and from XML text. GetXMLOutput writes a Payload envelope holding the source,
' type, application version and date, then a nested Note element with the five fields, and returns
' the document as a string. LoadXML parses such text and passes the document to LoadXMLDoc, which
' reads back only the Note fields, by path. cNotes creates these objects and matches them by
' NoteID when removing one.
Imports System.Windows.Forms
Imports System.Xml

Public Class cNote
    ''' <summary>
    ''' Each path matches the ELEMENT_ names below. LoadXMLDoc finds fields through these paths, so
    ''' renaming an element in only one list stops written notes from loading back.
    ''' </summary>
    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
    Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"
    Private PATH_NOTE As String = "/Payload/Note"
    Private PATH_NOTEID As String = "/Payload/Note/NoteID"
    Private PATH_NOTETYPEID As String = "/Payload/Note/NoteTypeID"
    Private PATH_NOTEUSERID As String = "/Payload/Note/UserID"
    Private PATH_NOTESUBJECT As String = "/Payload/Note/Subject"
    Private PATH_NOTEBODY As String = "/Payload/Note/Body"

    Private ELEMENT_PAYLOAD As String = "Payload"
    Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"
    Private ELEMENT_PAYLOADTYPE As String = "PayloadType"
    Private ELEMENT_SOURCEVERSION As String = "SourceVersion"
    Private ELEMENT_PAYLOADDATE As String = "PayloadDate"
    Private ELEMENT_NOTE As String = "Note"
    Private ELEMENT_NOTEID As String = "NoteID"
    Private ELEMENT_NOTETYPEID As String = "NoteTypeID"
    Private ELEMENT_NOTEUSERID As String = "UserID"
    Private ELEMENT_NOTESUBJECT As String = "Subject"
    Private ELEMENT_NOTEBODY As String = "Body"

    ''' <summary>
    ''' cNotes.Remove finds a note by this value, so notes that share an ID cannot be told apart
    ''' there.
    ''' </summary>
    Private mNoteID As Guid
    Private mintNoteTypeID As Integer = 0
    Private mstrUserID As String = ""
    Private mstrSubject As String = ""
    Private mstrBody As String = ""

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal pNoteID As Guid, ByVal pNoteTypeID As Integer, ByVal pUserID As String, ByVal pSubject As String, ByVal pBody As String)
        mNoteID = pNoteID
        mintNoteTypeID = pNoteTypeID
        mstrUserID = pUserID
        mstrSubject = pSubject
        mstrBody = pBody
    End Sub

    Public Property NoteID() As Guid
        Get
            Return mNoteID
        End Get
        Set(ByVal Value As Guid)
            mNoteID = Value
        End Set
    End Property
    Public Property NoteTypeID() As Integer
        Get
            Return mintNoteTypeID
        End Get
        Set(ByVal Value As Integer)
            mintNoteTypeID = Value
        End Set
    End Property
    Public Property UserID() As String
        Get
            Return mstrUserID
        End Get
        Set(ByVal Value As String)
            mstrUserID = Value
        End Set
    End Property

    Public Property Subject() As String
        Get
            Return mstrSubject
        End Get
        Set(ByVal Value As String)
            mstrSubject = Value
        End Set
    End Property

    Public Property Body() As String
        Get
            Return mstrBody
        End Get
        Set(ByVal Value As String)
            mstrBody = Value
        End Set
    End Property

    Public Function GetXMLOutput() As String
        Dim oMemoryStream As New IO.MemoryStream()
        Dim strOut As String = ""
        ' The parameterless UTF8Encoding writes no byte-order mark, so the decoded string starts
        ' directly with the declaration, marked standalone by WriteStartDocument(True).
        Dim oWriter As Xml.XmlTextWriter = New Xml.XmlTextWriter(oMemoryStream, New System.Text.UTF8Encoding())

        Dim arrOutput() As Byte

        oWriter.WriteStartDocument(True)
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteStartElement(ELEMENT_PAYLOAD)
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateLib")
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteElementString(ELEMENT_PAYLOADTYPE, "CoversheetNote")
        oWriter.WriteWhitespace(ControlChars.NewLine)
        ' The date comes from Now().ToString(), which follows the machine's culture, so
        ' PayloadDate text can differ in format between machines.
        oWriter.WriteElementString(ELEMENT_SOURCEVERSION, Application.ProductVersion.ToString)
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteElementString(ELEMENT_PAYLOADDATE, Now().ToString())
        oWriter.WriteWhitespace(ControlChars.NewLine)

        oWriter.WriteStartElement(ELEMENT_NOTE)
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteElementString(ELEMENT_NOTEID, mNoteID.ToString)
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteElementString(ELEMENT_NOTETYPEID, mintNoteTypeID.ToString)
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteElementString(ELEMENT_NOTEUSERID, mstrUserID)
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteElementString(ELEMENT_NOTESUBJECT, mstrSubject)
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteElementString(ELEMENT_NOTEBODY, mstrBody)
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteEndElement() 'end of Note element
        oWriter.WriteWhitespace(ControlChars.NewLine)

        oWriter.WriteEndElement() 'end of payload element
        oWriter.WriteWhitespace(ControlChars.NewLine)
        oWriter.WriteEndDocument()
        ' Flush pushes buffered output into the memory stream so its length covers the whole
        ' document before the array is sized from it.
        oWriter.Flush()

        'now, put the document in a string, for the return value
        ReDim arrOutput(oMemoryStream.Length - 1)
        ' Writing leaves the position at the end, so the stream is rewound; otherwise Read would
        ' copy nothing into the array.
        oMemoryStream.Seek(0, IO.SeekOrigin.Begin)
        oMemoryStream.Read(arrOutput, 0, oMemoryStream.Length)

        'put document into string
        strOut = System.Text.Encoding.UTF8.GetString(arrOutput, 0, arrOutput.Length)

        'close xml writer
        oWriter.Close()

        ' Closing the writer also closes the memory stream. That is safe here because the text has
        ' already been decoded into strOut.
        Return strOut

    End Function

    Public Function LoadXML(ByVal pXMLString As String) As Boolean

        ' The integer length converts to a Boolean: any nonzero length is True, so only an empty
        ' string takes the Else branch and returns False.
        If pXMLString.Length Then
            Try
                Dim oDoc As New Xml.XmlDocument()
                oDoc.LoadXml(pXMLString)
                Return LoadXMLDoc(oDoc)
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fields are assigned in order, and any exception returns False. Fields already assigned
    ''' before the failure keep their new values. For example, a NoteID text that is not a GUID
    ''' throws first, so nothing changes.
    ''' </summary>
    Private Function LoadXMLDoc(ByVal pDoc As XmlDocument) As Boolean

        Dim strValue As String = ""
        Dim fReturn As Boolean = False

        Try
            strValue = Utilities.GetElementValue(pDoc, PATH_NOTEID)
            ' The Guid constructor accepts GUID text such as the ToString form written by
            ' GetXMLOutput. Other text throws and goes to the Catch.
            mNoteID = New Guid(strValue)
            strValue = Utilities.GetElementValue(pDoc, PATH_NOTETYPEID)
            mintNoteTypeID = Utilities.StringToInt(strValue)
            mstrUserID = Utilities.GetElementValue(pDoc, PATH_NOTEUSERID)
            mstrSubject = Utilities.GetElementValue(pDoc, PATH_NOTESUBJECT)
            mstrBody = Utilities.GetElementValue(pDoc, PATH_NOTEBODY)

            fReturn = True

        Catch ex As Exception
            fReturn = False

        End Try

        Return fReturn
    End Function

End Class
