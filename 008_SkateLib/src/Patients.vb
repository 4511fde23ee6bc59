' Keeps an ordered, growable array of Patient objects and converts it to and from an XML Payload
' document and the results of a SQL Server stored-procedure search. GetXMLOutput writes each
' patient as a Patient element under /Payload/Patients. LoadXML parses such text and passes the
' document to LoadXMLDoc, which reads each element's children by position, in the same order they
' are written. LoadSearch needs the constructor that takes the connection and logger: it parses
' search criteria into a temporary Patient, runs the search procedure and adds one Patient per
' result row. Both loaders append to whatever the list already holds instead of replacing it.
Option Strict Off
Option Explicit On 

Imports System.Xml
Imports System.XML.XPath
Imports System.Data.SqlClient 
Imports System.Windows.Forms

Public Class Patients

	Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
	Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
	Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
	Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"
	''' <summary>
	''' XPath used by LoadXMLDoc to select every Patient element under the Patients container; the
	''' other paths name the header elements GetXMLOutput writes.
	''' </summary>
	Private PATH_PATIENT As String = "/Payload/Patients/Patient"

	Private ELEMENT_PAYLOAD As String = "Payload"
	Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"
	Private ELEMENT_PAYLOADTYPE As String = "PayloadType"
	Private ELEMENT_SOURCEVERSION As String = "SourceVersion"
	Private ELEMENT_PAYLOADDATE As String = "PayloadDate"

	' Patient List Elements
	Private ELEMENT_PATIENTS As String = "Patients"
	Private ELEMENT_PATIENT As String = "Patient"
	' Patient Element Data
	Private ELEMENT_HL7VISITID As String = "HL7_VisitID"
	Private ELEMENT_VISITID As String = "VisitID"
	Private ELEMENT_LASTNAME As String = "LastName"
	Private ELEMENT_FIRSTNAME As String = "FirstName"
	Private ELEMENT_ACCOUNTNUMBER As String = "AccountNumber"
	Private ELEMENT_MRN As String = "MRN"
	Private ELEMENT_DOB As String = "DOB"
	Private ELEMENT_ADMITDATE As String = "AdmitDate"
	Private ELEMENT_PAYER As String = "Payer"
	Private ELEMENT_INSURANCEID As String = "InsuranceID"
	Private ELEMENT_COMMENTS As String = "Comments"
	Private ELEMENT_SERVERID As String = "ServerID"
	Private ELEMENT_SITEID As String = "SiteID"


    ''' <summary>
    ''' Stays Nothing until a sizing constructor or an Add call creates it; Count reports 0 in that
    ''' state.
    ''' </summary>
    Private maPatients() As Patient
	''' <summary>
	''' Chooses in LoadSearch between calling the procedure in the connection's own server or
	''' through a name prefixed with a server built from the criteria's ServerID.
	''' </summary>
	Private mflgRunAsLocal As Boolean = False
	''' <summary>
	''' Used as is by LoadSearch, which never opens or closes it, so the caller owns the connection
	''' and must have it open before searching.
	''' </summary>
	Private mobjDBConn As System.Data.SqlClient.SqlConnection
	Private mobjLog As Logger

    Public Sub New()
        MyBase.New()

    End Sub


    ''' <summary>
    ''' Builds pCapacity placeholder patients, each constructed with its own index; pCapacity 0
    ''' gives ReDim maPatients(-1), an empty array, and the loop does not run.
    ''' </summary>
    Public Sub New(ByVal pCapacity As Integer)
        Dim lngIdx As Integer = 0

        ' Define a new array with pCapacity Patient objects, starting at 0,
        ' so that Arr.Length = pCapacity.
        ReDim maPatients(pCapacity - 1)

        For lngIdx = 0 To pCapacity - 1
            maPatients(lngIdx) = New Patient(lngIdx)
        Next lngIdx

    End Sub


    ''' <summary>
    ''' Only this constructor sets the connection, logger and local flag, so LoadSearch depends on
    ''' it; the array stays unset until the first Add.
    ''' </summary>
    Public Sub New(ByRef pConn As System.Data.SqlClient.SqlConnection, ByRef pLog As Logger, ByVal pRunAsLocal As Boolean)

        Me.mflgRunAsLocal = pRunAsLocal
        mobjDBConn = pConn
        mobjLog = pLog

    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                ' When the array was never created, Length throws a NullReferenceException, which
                ' is caught so that Count returns 0 instead.
                Return maPatients.Length
            Catch objException As Exception
                Return 0

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Every Add overload grows the array by exactly one slot and copies the existing elements, so
    ''' building a list of n patients costs quadratic copying.
    ''' </summary>
    Public Function Add() As Patient
        '----------------------------------------------------------------------------------------
        ' Purpose:  Adds a blank Patient object to the collection.
        '----------------------------------------------------------------------------------------
        Dim intCount As Integer

        intCount = Me.Count()

        ' Because the upper bound equals the old count, the length grows by one; with 3 patients
        ' ReDim gives indices 0 to 3 and the new patient goes in slot 3.
        ReDim Preserve maPatients(intCount)

        maPatients(intCount) = New Patient

        Add = maPatients(intCount)

    End Function

    Public Function Add(ByVal pPatient As Patient) As Patient
        '----------------------------------------------------------------------------------------
        ' Purpose:  Adds a new Patient object to the collection.
        '----------------------------------------------------------------------------------------
        Dim intCount As Integer

        intCount = Me.Count()

        ReDim Preserve maPatients(intCount)

        ' A Nothing argument is replaced with a blank Patient, so the array never holds a Nothing
        ' entry from this overload.
        If pPatient Is Nothing = False Then
            maPatients(intCount) = pPatient
        Else
            maPatients(intCount) = New Patient
        End If

        Add = maPatients(intCount)

    End Function

 
    Public Function Add(ByVal pHL7_VisitID As Integer, ByVal pVisitID As Integer, ByVal pLName As String, ByVal pFName As String, ByVal pAcctNo As String, ByVal pMRN As String, ByVal pPayer As String, ByVal pInsID As String, ByVal pDOB As Date, ByVal pAdmitDate As Date, ByVal pSiteID As String) As Patient
        Dim intCount As Integer
        intCount = Me.Count()

        ReDim Preserve maPatients(intCount)
        ' The Patient constructor takes the dates before Payer and InsuranceID, so the arguments
        ' are passed in a different order from this method's parameter list.
        maPatients(intCount) = New Patient(pHL7_VisitID, pVisitID, pLName, pFName, pAcctNo, pMRN, pDOB, pAdmitDate, pPayer, pInsID, pSiteID)
        Add = maPatients(intCount)

    End Function

    ''' <summary>
    ''' Rebuilds the array without the element at Index; an Index outside 0 to Count-1 matches no
    ''' element, so the array is rebuilt with the same contents.
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)

        Dim intIndex As Integer = 0
        Dim lngCount As Integer = Me.Count
        Dim colTemp As New ArrayList(10)

        If lngCount = 0 Then
            Exit Sub
        End If


        For intIndex = 0 To lngCount - 1
            If intIndex <> Index Then
                colTemp.Add(maPatients(intIndex))
            End If
        Next intIndex

        If colTemp.Count > 0 Then
            ' ToArray returns a plain Array typed as Patient elements; Option Strict Off lets it
            ' be assigned straight to the Patient() field.
            maPatients = colTemp.ToArray(GetType(Patient))
        Else
            '  Empty the array
            ' 
            System.Array.Resize(maPatients, 0)
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing when Index is out of range or the array was never created, instead of
    ''' throwing.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As Patient
        Try
            Return maPatients(Index)
        Catch objException As Exception
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Serializes the whole list into a UTF-8 XML string with CRLF whitespace between elements; an
    ''' empty list still produces the Payload header and an empty Patients element.
    ''' </summary>
    Public Function GetXMLOutput() As String

        Dim lngIdx As Integer = 0
        Dim xtWriter As System.Xml.XmlTextWriter
        Dim byInfo As Byte()
        Dim strOutput As String = ""
        Dim objPatient As Patient
        Dim stmIO As New System.IO.MemoryStream

        ' The writer targets a memory stream so that the bytes can be decoded back into a string
        ' once the document is complete.
        xtWriter = New System.Xml.XmlTextWriter(stmIO, New System.Text.UTF8Encoding)

        With xtWriter

            ' Begin the document with a root Payload element containing document
            ' identification, source location, type, version, and data
            ' creation date.

            .WriteStartDocument(True)
            .WriteWhitespace(vbCrLf)
            .WriteStartElement(ELEMENT_PAYLOAD)
            .WriteWhitespace(vbCrLf)
            .WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateLib") 
            .WriteWhitespace(vbCrLf)
            .WriteElementString(ELEMENT_PAYLOADTYPE, "PatientList")
            .WriteWhitespace(vbCrLf)
            .WriteElementString(ELEMENT_SOURCEVERSION, Application.ProductVersion.ToString)
            .WriteWhitespace(vbCrLf)
            ' Now.ToString, like the date values below, follows the current culture's format, and
            ' LoadXMLDoc parses dates back with IsDate and CDate under the culture in effect when
            ' it runs.
            .WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
            .WriteWhitespace(vbCrLf)

            ' Next, add the feature elements to the container element Patients

            .WriteStartElement(ELEMENT_PATIENTS)
            .WriteWhitespace(vbCrLf)

            ' Add each Patient object to the list. Each Patient object is
            ' preserved within a Patient element.

            If Me.Count > 0 Then
                For lngIdx = 0 To Me.Count - 1
                    objPatient = Me.Item(lngIdx)
                    .WriteStartElement(ELEMENT_PATIENT)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_HL7VISITID, objPatient.HL7_VisitID)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_VISITID, objPatient.VisitID)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_LASTNAME, objPatient.LastName)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_FIRSTNAME, objPatient.FirstName)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_ACCOUNTNUMBER, objPatient.AccountNumber)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_MRN, objPatient.MRN)
                    .WriteWhitespace(vbCrLf)

                    ' Dates that Utilities.ValidDate rejects are written as empty elements, which
                    ' LoadXMLDoc then leaves unset because IsDate fails on an empty string.
                    If Utilities.ValidDate(objPatient.DOB) Then
                        .WriteElementString(ELEMENT_DOB, objPatient.DOB.ToShortDateString)
                    Else
                        .WriteElementString(ELEMENT_DOB, "")
                    End If
                    .WriteWhitespace(vbCrLf)
                    If Utilities.ValidDate(objPatient.AdmitDate) Then
                        ' AdmitDate keeps its time of day through ToString, while DOB is written
                        ' with ToShortDateString as a date only.
                        .WriteElementString(ELEMENT_ADMITDATE, objPatient.AdmitDate.ToString)
                    Else
                        .WriteElementString(ELEMENT_ADMITDATE, "")
                    End If
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_PAYER, objPatient.Payer)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_INSURANCEID, objPatient.InsuranceID)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_COMMENTS, objPatient.Comments)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_SERVERID, objPatient.ServerID.ToString)
                    .WriteWhitespace(vbCrLf)
                    .WriteElementString(ELEMENT_SITEID, objPatient.SiteID)
                    .WriteWhitespace(vbCrLf)
                    .WriteEndElement()
                    .WriteWhitespace(vbCrLf)

                Next
            End If

            .WriteEndElement() ' Patients
            .WriteWhitespace(vbCrLf)
            .WriteEndElement() ' Payload
            .WriteWhitespace(vbCrLf)
            .WriteEndDocument()
            ' Flushing first ensures that every buffered character is in the stream before its
            ' length is used to size the byte buffer.
            .Flush()

            ReDim byInfo(stmIO.Length - 1)

            ' The writer left the stream position at the end, so it is rewound before the bytes
            ' are copied out.
            stmIO.Seek(0, IO.SeekOrigin.Begin)
            stmIO.Read(byInfo, 0, stmIO.Length)

            strOutput = Text.Encoding.UTF8.GetString(byInfo, _
                                                     0, _
                                                     byInfo.Length)

            ' The writer is closed only after the bytes have been read, since closing it also
            ' closes the underlying memory stream.
            .Close()
        End With

        Return strOutput

    End Function

    ''' <summary>
    ''' Returns False for empty text or text that does not parse; otherwise the result comes from
    ''' LoadXMLDoc, which appends the parsed patients to the current list.
    ''' </summary>
    Public Function LoadXML(ByVal pXMLString As String) As Boolean

        If pXMLString.Length = 0 Then
            LoadXML = False
            Exit Function
        End If

        Dim xmlDoc As System.Xml.XmlDocument

        Try
            xmlDoc = New System.Xml.XmlDocument
            ' With no resolver set, the document does not fetch external resources such as DTDs or
            ' entities referenced from the text while parsing.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(pXMLString)
        Catch exc As Exception
            Return False
        End Try

        LoadXML = Me.LoadXMLDoc(xmlDoc)

    End Function

    ''' <summary>
    ''' Parses search criteria from an XML buffer, runs the search procedure and appends one Patient
    ''' per returned row; it returns True only when every row has been read without an exception.
    ''' </summary>
    Public Function LoadSearch(ByVal pBuffer As String) As Boolean

        Dim flgReturn As Boolean = False
        Dim strBuffer As New System.Text.StringBuilder(200)
        Dim strProcedureName As String = ""

        Dim objPatient As Patient
        Dim objParam As SqlParameter
        Dim objCmd As SqlCommand
        Dim objDataReader As SqlDataReader
        Dim objPatientToAdd As Patient
        Dim strField As String = ""

        If pBuffer.Length = 0 Then
            If Not mobjLog Is Nothing Then
                mobjLog.WriteEntry(Logger.fcLogEntryTypes.fcWarning, "No search criteria received from client.", 0, Nothing)
            End If
            Return False
        End If

        Try

            objPatient = New Patient

            ' The criteria use the same Patient fields as a result, so name, account, MRN, DOB,
            ' payer, insurance ID, RHAID and ServerID all come from this parse.
            If objPatient.LoadXML(pBuffer) = False Then
                If Not mobjLog Is Nothing Then
                    mobjLog.WriteEntry(Logger.fcLogEntryTypes.fcWarning, "Failed to read search criteria.", 0, Nothing)
                End If
                Return False
            End If
            ' First find out if we're running in FULLSITE

            If Me.mflgRunAsLocal = True Then
                strProcedureName = "voicert.dbo.SearchPatients_Main"
            Else
                ' For ServerID 3, this builds the four-part name
                ' server3.voicert.dbo.SearchPatients_Main, which calls the procedure through that
                ' linked server.
                strBuffer.Append("server")
                strBuffer.Append(objPatient.ServerID.ToString)
                strBuffer.Append(".voicert.dbo.SearchPatients_Main")
                strProcedureName = strBuffer.ToString()
            End If

            objCmd = New SqlClient.SqlCommand(strProcedureName, mobjDBConn)
            objCmd.CommandType = CommandType.StoredProcedure


            objParam = objCmd.Parameters.Add("@LastName", SqlDbType.VarChar, 50)
            ' String criteria pass through Utilities.EscapeQuotes before being bound, so the
            ' procedure receives the escaped text.
            objParam.Value = Utilities.EscapeQuotes(objPatient.LastName)

            objParam = objCmd.Parameters.Add("@FirstName", SqlDbType.VarChar, 50)
            objParam.Value = Utilities.EscapeQuotes(objPatient.FirstName)

            objParam = objCmd.Parameters.Add("@PatAcctNo", SqlDbType.VarChar, 50)
            objParam.Value = Utilities.EscapeQuotes(objPatient.AccountNumber)

            objParam = objCmd.Parameters.Add("@PatMRNo", SqlDbType.VarChar, 50)
            objParam.Value = Utilities.EscapeQuotes(objPatient.MRN)

            objParam = objCmd.Parameters.Add("@PatDOB", SqlDbType.DateTime)
            ' A DOB that Utilities.ValidDate rejects is sent as DBNull, so an unset date is passed
            ' to the procedure as SQL NULL.
            If Utilities.ValidDate(objPatient.DOB) Then
                objParam.Value = objPatient.DOB
            Else
                objParam.Value = DBNull.Value
            End If

            objParam = objCmd.Parameters.Add("@PolicyNo", SqlDbType.VarChar, 50)
            objParam.Value = Utilities.EscapeQuotes(objPatient.InsuranceID)

            objParam = objCmd.Parameters.Add("@InsCompName", SqlDbType.VarChar, 50)
            objParam.Value = Utilities.EscapeQuotes(objPatient.Payer)

            objParam = objCmd.Parameters.Add("@RHAID", SqlDbType.VarChar, 10)
            objParam.Value = objPatient.RHAID

            objDataReader = objCmd.ExecuteReader()

            Do While objDataReader.Read

                ' Each row is appended through Add, so earlier contents of the collection stay in
                ' front of the search results.
                objPatientToAdd = Me.Add()
                ' The ID and date columns are assigned only when they are not DBNull, leaving the
                ' blank Patient's defaults in place for NULLs.
                If objDataReader("HL7_VisitID") Is DBNull.Value = False Then
                    objPatientToAdd.HL7_VisitID = CType(objDataReader("HL7_VisitID"), Integer)
                End If

                If objDataReader("VisitID") Is DBNull.Value = False Then
                    objPatientToAdd.VisitID = CType(objDataReader("VisitID"), Integer)
                End If

                ' Concatenating with an empty string turns a DBNull column into an empty string
                ' instead of raising a cast error.
                objPatientToAdd.LastName = objDataReader("PatLastName") & ""
                objPatientToAdd.FirstName = objDataReader("PatFirstName") & ""
                objPatientToAdd.AccountNumber = objDataReader("PatAcctNo") & ""
                objPatientToAdd.MRN = objDataReader("PatMRNo") & ""
                objPatientToAdd.SiteID = objDataReader("SiteID") & ""

                If objDataReader("PatDOB") Is DBNull.Value = False Then
                    objPatientToAdd.DOB = objDataReader("PatDOB")
                End If

                If objDataReader("AdmitDate") Is DBNull.Value = False Then
                    objPatientToAdd.AdmitDate = objDataReader("AdmitDate")
                End If

                objPatientToAdd.Payer = objDataReader("InsCompName") & ""
                objPatientToAdd.InsuranceID = objDataReader("PolicyNo") & ""
                ' The rows carry no server column, so each result takes the ServerID from the
                ' search criteria it came from.
                objPatientToAdd.ServerID = objPatient.ServerID

            Loop

            flgReturn = True

        Catch exc As Exception
            If Not mobjLog Is Nothing Then
                mobjLog.WriteEntry(exc, Nothing)
                flgReturn = False
            End If
        End Try

        ' Runs after both success and failure, so the reader is handed to
        ' Utilities.CloseDataReader whether or not the loop completed.
        Utilities.CloseDataReader(objDataReader)
        Return flgReturn

    End Function

    ''' <summary>
    ''' Reads the children of each Patient element by ordinal position, not by name, relying on the
    ''' order GetXMLOutput writes.
    ''' </summary>
    Private Function LoadXMLDoc(ByVal pDoc As XmlDocument) As Boolean
        ' Purpose:  Loads Patients information from the XML source document.


        Dim objNode As XmlNode
        Dim objNodeList As XmlNodeList
        Dim strValue As String = ""
        Dim objPatient As Patient

        Try

            objNodeList = pDoc.SelectNodes(PATH_PATIENT)

            For Each objNode In objNodeList
                objPatient = Me.Add()
                strValue = Utilities.GetNodeValue(objNode, 0)
                ' Numeric fields are converted with Utilities.StringToInt, and date fields are
                ' assigned only when IsDate accepts the text, so empty dates leave the defaults in
                ' place.
                objPatient.HL7_VisitID = Utilities.StringToInt(strValue)
                strValue = Utilities.GetNodeValue(objNode, 1)
                objPatient.VisitID = Utilities.StringToInt(strValue)
                objPatient.LastName = Utilities.GetNodeValue(objNode, 2)
                objPatient.FirstName = Utilities.GetNodeValue(objNode, 3)
                objPatient.AccountNumber = Utilities.GetNodeValue(objNode, 4)
                objPatient.MRN = Utilities.GetNodeValue(objNode, 5)
                strValue = Utilities.GetNodeValue(objNode, 6)
                If IsDate(strValue) Then
                    objPatient.DOB = CDate(strValue)
                End If
                strValue = Utilities.GetNodeValue(objNode, 7)
                If IsDate(strValue) Then
                    objPatient.AdmitDate = CDate(strValue)
                End If
                objPatient.Payer = Utilities.GetNodeValue(objNode, 8)
                objPatient.InsuranceID = Utilities.GetNodeValue(objNode, 9)
                objPatient.Comments = Utilities.GetNodeValue(objNode, 10)
                strValue = Utilities.GetNodeValue(objNode, 11)
                objPatient.ServerID = Utilities.StringToInt(strValue)
                objPatient.SiteID = Utilities.GetNodeValue(objNode, 12)

            Next
            ' If any element throws partway through, the method returns False, but the patients
            ' already appended stay in the collection.
            Return True
        Catch exc As Exception
            Return False
        End Try

    End Function

End Class
