' Two classes that carry patient records to and from XML payloads. Patient_RP5 holds one record
' and writes or reads a payload with a single Patient element directly under Payload. Patients_RP5
' keeps a growable array of Patient_RP5 objects and writes or reads a payload whose Patient
' elements sit inside a Patients element. LoadXML appends the parsed records to whatever the array
' already holds. LoadSearch needs the connection constructor: it parses a single-patient search
' payload, runs a stored procedure with its name, account and MRN fields, and appends one record
' per returned row.
Option Explicit On 

Imports LandaRen.Core
Imports System.Data.SqlClient
Imports System.Data
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

''' <summary>
''' Records live in maPatients, which stays Nothing until the capacity constructor or Add creates
''' it. Count, Item, GetXMLOutput and both loaders all read or grow that one array.
''' </summary>
Public Class Patients_RP5

    '   Constants
    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
    Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"
    Private PATH_PATIENT As String = "/Payload/Patients/Patient"
    Private ELEMENT_PAYLOAD As String = "Payload"
    Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"
    Private ELEMENT_PAYLOADTYPE As String = "PayloadType"
    Private ELEMENT_SOURCEVERSION As String = "SourceVersion"
    Private ELEMENT_PAYLOADDATE As String = "PayloadDate"
    Private ELEMENT_PATIENTS As String = "Patients"
    Private ELEMENT_PATIENT As String = "Patient"
    Private ELEMENT_LASTNAME As String = "LastName"
    Private ELEMENT_FIRSTNAME As String = "FirstName"
    Private ELEMENT_ACCOUNTNUMBER As String = "AccountNumber"
    Private ELEMENT_MRN As String = "MRN"
    Private ELEMENT_DOB As String = "DOB"
    Private ELEMENT_ADMITDATE As String = "AdmitDate"
    Private ELEMENT_SERVERID As String = "ServerID"
    Private ELEMENT_LOCATIONCODE As String = "LocationCode"

    '   Variables
    Private maPatients() As Patient_RP5        '   Array of Patient objects
    ''' <summary>
    ''' When True, LoadSearch calls the procedure by its three-part name. When False, it prefixes a
    ''' server name built from the search ServerID.
    ''' </summary>
    Private mflgRunAsLocal As Boolean = False
    ''' <summary>
    ''' Only LoadSearch uses this connection, and it never opens or closes it. The caller must pass
    ''' a connection that is already open, or ExecuteReader fails inside LoadSearch's Try and the
    ''' search returns False.
    ''' </summary>
    Private mobjDBConn As SqlConnection
    ''' <summary>
    ''' May be Nothing. LoadSearch checks it before every write, so a missing logger only silences
    ''' the messages.
    ''' </summary>
    Private mobjLog As Logger

    '   Constructor
    Sub New()
        '   This constructor is for use by the Business objects.
        '   It will set the used to retrieve data from all servers.
    End Sub

    ''' <summary>
    ''' ReDim takes an upper bound, so a capacity of 3 gives indexes 0 to 2, and a capacity of 0
    ''' gives an empty array with Count 0. Each slot is filled here so Item and GetXMLOutput get a
    ''' real object for every index. Later Add calls append after these slots instead of reusing
    ''' them.
    ''' </summary>
    Sub New(ByVal pCapacity As Integer)
        '   This constructor is used to pre-size the Patients array
        '   by the client when it is going to send XML to the Business.
        Dim I As Integer = 0
        ReDim maPatients(pCapacity - 1)
        For I = 0 To pCapacity - 1
            maPatients(I) = New Patient_RP5
        Next

    End Sub

    ''' <summary>
    ''' ByRef has no effect because the parameters are never reassigned. The fields simply share the
    ''' caller's connection and logger objects.
    ''' </summary>
    Sub New(ByRef pConn As SqlConnection, ByRef pLog As Logger, ByVal pRunAsLocal As Boolean)
        '   This constructor needs the SqlConnection object it will use to
        '   retrieve data in this process.
        mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
        mobjLog = pLog
    End Sub

    '   Properties

    '   Methods
    ReadOnly Property Count() As Integer
        Get
            Dim lint As Integer
            ' The parameterless and connection constructors leave maPatients as Nothing. Reading
            ' Length then throws, and the Catch turns that into 0 so callers need no null check.
            Try
                lint = maPatients.Length
            Catch ex As Exception
                lint = 0
            End Try
            Return lint
        End Get
    End Property

    ''' <summary>
    ''' Every call grows the array by exactly one slot with ReDim Preserve, which copies the whole
    ''' array. With Count 3, ReDim maPatients(3) gives four slots and the new record goes at index
    ''' 3. ReDim Preserve also works when the array is still Nothing, so the first Add creates it.
    ''' </summary>
    Function Add() As Patient_RP5
        Dim lint As Integer = Count
        ReDim Preserve maPatients(lint)
        maPatients(lint) = New Patient_RP5
        Return maPatients(lint)
    End Function

    ''' <summary>
    ''' An index out of range, or an array that is still Nothing, returns Nothing instead of raising
    ''' an exception.
    ''' </summary>
    Function Item(ByVal Index As Integer) As Patient_RP5
        Try
            Item = maPatients(Index)
        Catch ex As Exception
            Item = Nothing
        End Try
    End Function

    Function GetXMLOutput() As String
        '   This method builds an XML string from the object and returns
        '   it to the caller.
        '       Returns XML string

        Dim I As Integer = 0
        Dim lobjStream As New MemoryStream
        Dim lstrXML As String = ""
        Dim lobjXml As XmlTextWriter
        ' The parameterless UTF8Encoding writes no byte-order mark, so the decoded string starts
        ' directly with the XML declaration.
        lobjXml = New XmlTextWriter(lobjStream, New System.Text.UTF8Encoding)
        ' True adds standalone="yes" to the declaration. The explicit CRLF whitespace writes put
        ' each element on its own line.
        lobjXml.WriteStartDocument(True)

        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteStartElement(ELEMENT_PAYLOAD)
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateLib")
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_PAYLOADTYPE, "PatientList")
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_SOURCEVERSION, Application.ProductVersion.ToString)
        lobjXml.WriteWhitespace(vbCrLf)
        ' Now.ToString uses the current culture's format, so this header value is not
        ' culture-neutral.
        lobjXml.WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
        lobjXml.WriteWhitespace(vbCrLf)

        lobjXml.WriteStartElement(ELEMENT_PATIENTS)
        lobjXml.WriteWhitespace(vbCrLf)

        Dim objPatient As Patient_RP5
        Dim arrByteContent As Byte()
        ' With no records, the output still holds an empty Patients element, which LoadXMLDoc
        ' reads back as zero patients.
        If Count > 0 Then
            For I = 0 To Count - 1
                objPatient = Item(I)

                ' The child order written here, LastName to LocationCode, is the positional order
                ' that LoadXMLDoc reads by index 0 to 7. Reordering these writes breaks the
                ' reload.
                lobjXml.WriteStartElement(ELEMENT_PATIENT)
                lobjXml.WriteWhitespace(vbCrLf)
                lobjXml.WriteElementString(ELEMENT_LASTNAME, objPatient.LastName)
                lobjXml.WriteWhitespace(vbCrLf)
                lobjXml.WriteElementString(ELEMENT_FIRSTNAME, objPatient.FirstName)
                lobjXml.WriteWhitespace(vbCrLf)
                lobjXml.WriteElementString(ELEMENT_ACCOUNTNUMBER, objPatient.AccountNumber)
                lobjXml.WriteWhitespace(vbCrLf)
                lobjXml.WriteElementString(ELEMENT_MRN, objPatient.MRN)
                lobjXml.WriteWhitespace(vbCrLf)
                If Utilities.ValidDate(objPatient.DOB) Then
                    ' DOB is written as a short date without time, but AdmitDate below keeps its
                    ' time part. Both use the current culture, so the reader must parse with a
                    ' compatible culture for IsDate to accept them.
                    lobjXml.WriteElementString(ELEMENT_DOB, objPatient.DOB.ToShortDateString)
                Else
                    lobjXml.WriteElementString(ELEMENT_DOB, "")
                End If
                lobjXml.WriteWhitespace(vbCrLf)
                If Utilities.ValidDate(objPatient.AdmitDate) Then
                    lobjXml.WriteElementString(ELEMENT_ADMITDATE, objPatient.AdmitDate.ToString)
                Else
                    lobjXml.WriteElementString(ELEMENT_ADMITDATE, "")
                End If
                lobjXml.WriteWhitespace(vbCrLf)
                lobjXml.WriteElementString(ELEMENT_SERVERID, objPatient.ServerID.ToString)
                lobjXml.WriteWhitespace(vbCrLf)
                lobjXml.WriteElementString(ELEMENT_LOCATIONCODE, objPatient.LocationCode)
                lobjXml.WriteWhitespace(vbCrLf)
                lobjXml.WriteEndElement()
                lobjXml.WriteWhitespace(vbCrLf)

            Next
        End If
        ' Closes Patients. The next WriteEndElement closes Payload.
        lobjXml.WriteEndElement()

        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteEndElement()
        lobjXml.WriteWhitespace(vbCrLf)

        lobjXml.WriteEndDocument()
        ' Flush pushes the writer's buffered bytes into the MemoryStream. Without it, the length
        ' and bytes read below would be incomplete.
        lobjXml.Flush()

        '   Now we have to convert the full MemoryStream to a string
        ReDim arrByteContent((lobjStream.Length) - 1)
        lobjStream.Seek(0, SeekOrigin.Begin)
        lobjStream.Read(arrByteContent, 0, CInt(lobjStream.Length))
        ' Decodes with the same UTF-8 encoding the writer used.
        lstrXML = System.Text.Encoding.UTF8.GetString(arrByteContent, 0, arrByteContent.Length)

        ' Closing the writer also closes the MemoryStream, which is why the bytes are copied out
        ' first.
        lobjXml.Close()

        Return lstrXML
    End Function

    Function LoadXML(ByVal pXMLString As String) As Boolean
        '   This method loads the class variables from the passed XML string.
        '   It makes an initial check to see if data was passed to it
        '   and if not returns false.
        '       pXMLString is the source string to be used to load the class variables
        '       Returns true if successful, false if not

        Dim lobjXMLDoc As XmlDocument

        '   No need to process if there is no string
        If pXMLString.Length = 0 Then
            ' pXMLString must not be Nothing, because Length is read outside the Try.
            Return False
        End If

        Try
            '   Create a new XML document instance
            lobjXMLDoc = New XmlDocument

            lobjXMLDoc.LoadXml(pXMLString)

        Catch ex As Exception
            ' Malformed XML returns False before any record is added, so the array stays
            ' unchanged.
            Return False
        End Try

        ' Parsed records are appended to the existing entries. Loading the same payload twice
        ' doubles the list.
        Return LoadXMLDoc(lobjXMLDoc)

    End Function

    ''' <summary>
    ''' pBuffer must be a single-patient payload from Patient_RP5.GetXMLOutput, because
    ''' lobjSearch.LoadXML reads the /Payload/Patient paths.
    ''' </summary>
    Function LoadSearch(ByVal pBuffer As String) As Boolean
        '   This method loads a Patients instance with the XML buffer
        '   passed to it based on partial patient names.
        '       pBuffer is the XML string converted to a string object
        '       Returns true if successful; false if not

        Dim lflgPass As Boolean = False
        Dim lsbTemp As New StringBuilder(200)
        Dim lstrSQL As String = ""
        Dim lobjParm As SqlParameter
        Dim lobjCmd As SqlCommand
        Dim lobjReader As SqlDataReader = Nothing
        Dim lstrMessage As String = ""

        '   No need to process if there is no string
        If pBuffer.Length = 0 Then
            If mobjLog IsNot Nothing Then
                mobjLog.WriteEntry(Logger.fcLogEntryTypes.fcWarning, "No search criteria received from client.", 0, Nothing)
            End If
            Return False
        End If

        Try
            Dim lobjSearch As New Patient_RP5
            ' A payload that does not parse returns False without a log entry.
            If lobjSearch.LoadXML(pBuffer) = False Then Return False

            If mflgRunAsLocal = True Then
                lstrSQL = "voicert.dbo.SearchPatientsToIndex"
            Else
                lsbTemp.Append("server")
                ' With ServerID 3 the command text becomes
                ' server3.voicert.dbo.SearchPatientsToIndex. The ServerID comes from the search
                ' payload.
                lsbTemp.Append(lobjSearch.ServerID.ToString)
                lsbTemp.Append(".voicert.dbo.SearchPatientsToIndex")
                lstrSQL = lsbTemp.ToString

            End If

            ' If the parameterless constructor was used, mobjDBConn is Nothing and ExecuteReader
            ' throws inside the Try, so the search returns False.
            lobjCmd = New SqlCommand(lstrSQL, mobjDBConn)
            lobjCmd.CommandType = System.Data.CommandType.StoredProcedure

            '   @LastName varchar(50),
            '@FirstName varchar(50),
            '@PatAcctNo varchar(50),
            '@PatMRNo varchar(50)
            lobjParm = lobjCmd.Parameters.Add("@LastName", SqlDbType.VarChar, 50)
            lobjParm.Value = lobjSearch.LastName
            lobjParm = lobjCmd.Parameters.Add("@FirstName", SqlDbType.VarChar, 50)
            lobjParm.Value = lobjSearch.FirstName
            lobjParm = lobjCmd.Parameters.Add("@PatAcctNo", SqlDbType.VarChar, 50)
            lobjParm.Value = lobjSearch.AccountNumber
            lobjParm = lobjCmd.Parameters.Add("@PatMRNo", SqlDbType.VarChar, 50)
            lobjParm.Value = lobjSearch.MRN

            '   PatID, PatLastName, PatFirstName, PatDOB, PatAcctNo, PatMRNo, AdmitDate
            lobjReader = lobjCmd.ExecuteReader()


            Dim lobjPatient As Patient_RP5
            Do While lobjReader.Read()
                ' Each row appends one record. Rows added before a later failure stay in the array
                ' even though the method then returns False.
                lobjPatient = Add()
                ' Concatenating "" turns a DBNull column into an empty string.
                lobjPatient.LastName = lobjReader("PatLastName") & ""
                lobjPatient.FirstName = lobjReader("PatFirstName") & ""
                lobjPatient.AccountNumber = lobjReader("PatAcctNo") & ""
                lobjPatient.MRN = lobjReader("PatMRNo") & ""
                ' A NULL date leaves the property at its default Date value, and GetXMLOutput's
                ' ValidDate check decides how that value is written.
                If lobjReader("PatDOB") IsNot DBNull.Value Then
                    lobjPatient.DOB = CDate(lobjReader("PatDOB"))
                End If
                If lobjReader("AdmitDate") IsNot DBNull.Value Then
                    lobjPatient.AdmitDate = CDate(lobjReader("AdmitDate"))
                End If
                ' LocationCode is not in the column list above, but the result set must still
                ' contain it. A missing column makes the reader throw, which lands in the Catch.
                lobjPatient.LocationCode = lobjReader("LocationCode") & ""
                ' The result rows carry no server number, so each record takes the ServerID of the
                ' server that was queried.
                lobjPatient.ServerID = lobjSearch.ServerID

            Loop
            ' This is the last statement in the Try, so any earlier exception leaves lflgPass
            ' False whether or not a logger exists.
            lflgPass = True

        Catch ex As Exception
            '   write message to eventlog
            If mobjLog IsNot Nothing Then
                mobjLog.WriteEntry(ex, Nothing)
                lflgPass = False
            End If

        End Try

        '   Close all objects
        Utilities.CloseDataReader(lobjReader)

        Return lflgPass

    End Function

    ''' <summary>
    ''' Only the Patient elements under /Payload/Patients are read, so a single-patient payload
    ''' yields zero records and still returns True.
    ''' </summary>
    Private Function LoadXMLDoc(ByVal pDoc As XmlDocument) As Boolean
        '   This method loads the class variables from the passed XML Document.
        '       Returns true if successful, false if not

        Dim lflgPass As Boolean = False
        Dim lobjNodes As XmlNodeList
        Dim lobjNode As XmlNode
        Dim lstrDate As String = ""
        Dim lobjPatient As Patient_RP5

        Try
            lobjNodes = pDoc.SelectNodes(PATH_PATIENT)

            For Each lobjNode In lobjNodes
                lobjPatient = Add()
                ' Indexes 0 to 7 are child positions and must follow the write order in
                ' GetXMLOutput. This works because XmlDocument drops the whitespace-only nodes
                ' between elements by default.
                lobjPatient.LastName = Utilities.GetNodeValue(lobjNode, 0)
                lobjPatient.FirstName = Utilities.GetNodeValue(lobjNode, 1)
                lobjPatient.AccountNumber = Utilities.GetNodeValue(lobjNode, 2)
                lobjPatient.MRN = Utilities.GetNodeValue(lobjNode, 3)
                lstrDate = Utilities.GetNodeValue(lobjNode, 4)
                ' An empty or unparsable date leaves the new record's date at its default instead
                ' of failing the load.
                If IsDate(lstrDate) Then
                    lobjPatient.DOB = CDate(lstrDate)
                End If
                lstrDate = Utilities.GetNodeValue(lobjNode, 5)
                If IsDate(lstrDate) Then
                    lobjPatient.AdmitDate = CDate(lstrDate)
                End If
                lstrDate = Utilities.GetNodeValue(lobjNode, 6)
                ' ServerID is the seventh child and goes through StringToInt. lstrDate is simply
                ' reused as a scratch string here.
                lobjPatient.ServerID = Utilities.StringToInt(lstrDate)
                lobjPatient.LocationCode = Utilities.GetNodeValue(lobjNode, 7)

            Next

            lflgPass = True

        Catch ex As Exception
            ' Records appended before the exception remain in the array.
            lflgPass = False
        End Try

        Return lflgPass

    End Function

End Class

''' <summary>
''' One patient record. Its XML payload has no LocationCode element, so LocationCode is set only by
''' the Patients_RP5 loaders, never by this class's XML.
''' </summary>
Public Class Patient_RP5

    '   Constants
    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
    Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"
    ''' <summary>
    ''' Patient sits directly under Payload here, unlike the Patients wrapper used by Patients_RP5.
    ''' </summary>
    Private PATH_PATIENT As String = "/Payload/Patient"
    Private PATH_LASTNAME As String = "/Payload/Patient/LastName"
    Private PATH_FIRSTNAME As String = "/Payload/Patient/FirstName"
    Private PATH_ACCOUNTNUMBER As String = "/Payload/Patient/AccountNumber"
    Private PATH_MRN As String = "/Payload/Patient/MRN"
    Private PATH_DOB As String = "/Payload/Patient/DOB"
    Private PATH_ADMITDATE As String = "/Payload/Patient/AdmitDate"
    Private PATH_SERVERID As String = "/Payload/Patient/ServerID"
    Private ELEMENT_PAYLOAD As String = "Payload"
    Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"
    Private ELEMENT_PAYLOADTYPE As String = "PayloadType"
    Private ELEMENT_SOURCEVERSION As String = "SourceVersion"
    Private ELEMENT_PAYLOADDATE As String = "PayloadDate"
    Private ELEMENT_PATIENT As String = "Patient"
    Private ELEMENT_LASTNAME As String = "LastName"
    Private ELEMENT_FIRSTNAME As String = "FirstName"
    Private ELEMENT_ACCOUNTNUMBER As String = "AccountNumber"
    Private ELEMENT_MRN As String = "MRN"
    Private ELEMENT_DOB As String = "DOB"
    Private ELEMENT_ADMITDATE As String = "AdmitDate"
    Private ELEMENT_SERVERID As String = "ServerID"

    '   Variables
    Private mstrFirstName As String = ""
    Private mstrLastName As String = ""
    ''' <summary>
    ''' Stays at the default Date value until a loader finds a parsable date. GetXMLOutput uses
    ''' Utilities.ValidDate to decide whether to write it.
    ''' </summary>
    Private mdtDOB As Date
    Private mstrAccountNumber As String = ""
    Private mstrMRN As String = ""
    Private mdtAdmitDate As Date
    Private mstrLocationCode As String = ""
    ''' <summary>
    ''' Used by LoadSearch to choose the server prefix, and copied into every record the search
    ''' returns.
    ''' </summary>
    Private mintServerID As Integer = 0

    '   PROPERTIES

    Public Property FirstName() As String
        Get
            Return mstrFirstName
        End Get

        Set(ByVal Value As String)
            mstrFirstName = Value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return mstrLastName
        End Get

        Set(ByVal Value As String)
            mstrLastName = Value
        End Set
    End Property

    Public Property DOB() As Date
        Get
            Return mdtDOB
        End Get

        Set(ByVal Value As Date)
            mdtDOB = Value
        End Set
    End Property

    Public Property AccountNumber() As String
        Get
            Return mstrAccountNumber
        End Get

        Set(ByVal Value As String)
            mstrAccountNumber = Value
        End Set
    End Property

    Public Property MRN() As String
        Get
            Return mstrMRN
        End Get

        Set(ByVal Value As String)
            mstrMRN = Value
        End Set
    End Property

    Public Property AdmitDate() As Date
        Get
            Return mdtAdmitDate
        End Get

        Set(ByVal Value As Date)
            mdtAdmitDate = Value
        End Set
    End Property

    Public Property LocationCode() As String
        Get
            Return mstrLocationCode
        End Get

        Set(ByVal Value As String)
            mstrLocationCode = Value
        End Set
    End Property

    Public Property ServerID() As Integer
        Get
            Return mintServerID
        End Get

        Set(ByVal Value As Integer)
            mintServerID = Value
        End Set
    End Property

    '   METHODS

    Function GetXMLOutput() As String
        '   This method builds an XML string from the object and returns
        '   it to the caller.
        '       Returns XML string

        Dim lobjStream As New MemoryStream
        Dim lstrXML As String = ""
        Dim lobjXml As XmlTextWriter

        ' The payload is built the same way as in Patients_RP5.GetXMLOutput, with the same
        ' encoding and flush-then-copy steps, but PayloadType is Patient and it holds one Patient
        ' element without LocationCode.
        lobjXml = New XmlTextWriter(lobjStream, New System.Text.UTF8Encoding)
        lobjXml.WriteStartDocument(True)

        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteStartElement(ELEMENT_PAYLOAD)
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateLib")
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_PAYLOADTYPE, "Patient")
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_SOURCEVERSION, Application.ProductVersion.ToString)
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
        lobjXml.WriteWhitespace(vbCrLf)

        lobjXml.WriteStartElement(ELEMENT_PATIENT)
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_LASTNAME, mstrLastName)
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_FIRSTNAME, mstrFirstName)
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_ACCOUNTNUMBER, mstrAccountNumber)
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_MRN, mstrMRN)
        lobjXml.WriteWhitespace(vbCrLf)
        If Utilities.ValidDate(mdtDOB) Then
            lobjXml.WriteElementString(ELEMENT_DOB, mdtDOB.ToShortDateString)
        Else
            lobjXml.WriteElementString(ELEMENT_DOB, "")
        End If
        lobjXml.WriteWhitespace(vbCrLf)
        If Utilities.ValidDate(mdtAdmitDate) Then
            lobjXml.WriteElementString(ELEMENT_ADMITDATE, mdtAdmitDate.ToString)
        Else
            lobjXml.WriteElementString(ELEMENT_ADMITDATE, "")
        End If
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteElementString(ELEMENT_SERVERID, mintServerID.ToString)
        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteEndElement()
        ' The first WriteEndElement closes Patient and this one closes Payload. No whitespace is
        ' written between them.
        lobjXml.WriteEndElement()

        lobjXml.WriteWhitespace(vbCrLf)
        lobjXml.WriteEndDocument()
        lobjXml.Flush()

        '   Now we have to convert the full MemoryStream to a string
        Dim arrByteContent(CInt(lobjStream.Length) - 1) As Byte
        lobjStream.Seek(0, SeekOrigin.Begin)
        lobjStream.Read(arrByteContent, 0, CInt(lobjStream.Length))
        lstrXML = System.Text.Encoding.UTF8.GetString(arrByteContent, 0, arrByteContent.Length)

        lobjXml.Close()

        Return lstrXML
    End Function

    Public Function LoadXML(ByVal pXMLString As String) As Boolean
        '   This method loads the class variables from the passed XML string.
        '   It makes an initial check to see if data was passed to it
        '   and if not returns false.
        '       pXMLString is the source string to be used to load the class variables
        '       Returns true if successful, false if not

        Dim lobjXMLDoc As XmlDocument

        '   No need to process if there is no string
        If pXMLString.Length = 0 Then
            Return False
        End If

        Try
            '   Create a new XML document instance
            lobjXMLDoc = New XmlDocument

            lobjXMLDoc.LoadXml(pXMLString)

        Catch ex As Exception
            Return False
        End Try

        ' Fields are overwritten in place, not reset first. Loading into a used object can keep
        ' earlier values where the new payload has no usable value, as with unparsable dates.
        Return LoadXMLDoc(lobjXMLDoc)

    End Function

    Private Function LoadXMLDoc(ByVal pDoc As XmlDocument) As Boolean
        '   This method loads the class variables from the passed XML Document.
        '       pDoc is the XML document from which values are read
        '       Returns true if successful, false if not

        Dim lstrDate As String = ""
        Dim lflgPass As Boolean = False

        Try
            mstrLastName = Utilities.GetElementValue(pDoc, PATH_LASTNAME)
            mstrFirstName = Utilities.GetElementValue(pDoc, PATH_FIRSTNAME)
            mstrAccountNumber = Utilities.GetElementValue(pDoc, PATH_ACCOUNTNUMBER)
            mstrMRN = Utilities.GetElementValue(pDoc, PATH_MRN)
            lstrDate = Utilities.GetElementValue(pDoc, PATH_DOB)
            ' IsDate and CDate parse with the current culture, matching the culture-dependent
            ' strings that GetXMLOutput writes. A value that does not parse keeps the previous
            ' date.
            If IsDate(lstrDate) Then mdtDOB = CDate(lstrDate)
            lstrDate = Utilities.GetElementValue(pDoc, PATH_ADMITDATE)
            If IsDate(lstrDate) Then mdtAdmitDate = CDate(lstrDate)
            lstrDate = Utilities.GetElementValue(pDoc, PATH_SERVERID)
            ' ServerID is parsed with Utilities.StringToInt. Its result picks the server prefix
            ' that LoadSearch builds.
            mintServerID = Utilities.StringToInt(lstrDate)

            lflgPass = True

        Catch ex As Exception
            lflgPass = False
        End Try

        Return lflgPass

    End Function

End Class
