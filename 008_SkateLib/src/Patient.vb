' Holds one patient record's identity, visit and billing fields, and turns it into or out of a
' small XML document. GetXMLOutput writes the fields inside a Payload/Patient envelope that starts
' with a header giving source, payload type, version and timestamp. LoadXML parses such text and
' passes the document to LoadXMLDoc, which reads each field back by its absolute path. For written
' output to reload, the PATH strings must stay in step with the ELEMENT names. Read-only
' properties classify the record from the current field values, and Clone builds a new Patient
' through the public setters.
Imports System.Xml

Public Class Patient

    ''' <summary>
    ''' The last three members are aliases: each reuses one of the values 0, 1 and 2 of the first
    ''' three, so comparing against either name gives the same result.
    ''' </summary>
    Enum skPatientInfoSource
        skNew = 0
        skHL7 = 1
        skUser = 2
        EnteredByUser = skNew
        skisPatientDemographicSystem = skHL7
        GaltaTecDB = skUser
    End Enum

    ''' <summary>
    ''' Absolute XPath-style locations handed to Utilities.GetElementValue by LoadXMLDoc. Each one
    ''' is the ELEMENT_PAYLOAD and ELEMENT_PATIENT nesting that GetXMLOutput produces, followed by
    ''' the matching ELEMENT name, so renaming one side without the other stops that field from
    ''' loading.
    ''' </summary>
    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
    Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"
    Private PATH_PATIENT As String = "/Payload/Patient"
    Private PATH_HL7VISITID As String = "/Payload/Patient/HL7_VisitID"
    Private PATH_VISITID As String = "/Payload/Patient/VisitID"
    Private PATH_LASTNAME As String = "/Payload/Patient/LastName"
    Private PATH_FIRSTNAME As String = "/Payload/Patient/FirstName"
    Private PATH_ACCOUNTNUMBER As String = "/Payload/Patient/AccountNumber"
    Private PATH_MRN As String = "/Payload/Patient/MRN"
    Private PATH_SITEID As String = "/Payload/Patient/SiteID"
    Private PATH_DOB As String = "/Payload/Patient/DOB"
    Private PATH_ADMITDATE As String = "/Payload/Patient/AdmitDate"
    Private PATH_PAYER As String = "/Payload/Patient/Payer"
    Private PATH_INSURANCEID As String = "/Payload/Patient/InsuranceID"
    Private PATH_COMMENTS As String = "/Payload/Patient/Comments"
    Private PATH_SERVERID As String = "/Payload/Patient/ServerID"
    Private PATH_RHAID As String = "/Payload/Patient/RHAID"

    ''' <summary>
    ''' Element names written by GetXMLOutput. ELEMENT_PATIENT also serves as the text of the
    ''' PayloadType element.
    ''' </summary>
    Private ELEMENT_PAYLOAD As String = "Payload"
    Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"
    Private ELEMENT_PAYLOADTYPE As String = "PayloadType"
    Private ELEMENT_SOURCEVERSION As String = "SourceVersion"
    Private ELEMENT_PAYLOADDATE As String = "PayloadDate"
    Private ELEMENT_PATIENT As String = "Patient"
    Private ELEMENT_HL7VISITID As String = "HL7_VisitID"
    Private ELEMENT_VISITID As String = "VisitID"
    Private ELEMENT_LASTNAME As String = "LastName"
    Private ELEMENT_FIRSTNAME As String = "FirstName"
    Private ELEMENT_ACCOUNTNUMBER As String = "AccountNumber"
    Private ELEMENT_MRN As String = "MRN"
    Private ELEMENT_SITEID As String = "SiteID"
    Private ELEMENT_DOB As String = "DOB"
    Private ELEMENT_ADMITDATE As String = "AdmitDate"
    Private ELEMENT_PAYER As String = "Payer"
    Private ELEMENT_INSURANCEID As String = "InsuranceID"
    Private ELEMENT_COMMENTS As String = "Comments"
    Private ELEMENT_SERVERID As String = "ServerID"
    Private ELEMENT_RHAID As String = "RHAID"

    ''' <summary>
    ''' Zero in the two visit IDs means "not set", and PatientInfoSource relies on that.
    ''' </summary>
    Private mintPatientIndex As Integer = 0
    Private mintHL7_VisitID As Integer = 0
    Private mintVisitID As Integer = 0
    Private mstrLastName As String = ""
    Private mstrFirstName As String = ""
    Private mstrAccountNumber As String = ""
    Private mstrMRN As String = ""
    Private mstrSiteID As String = ""
    ''' <summary>
    ''' Until assigned, both dates hold the Date default (year 1, January 1). IsEmpty, CommentsOnly
    ''' and GetXMLOutput screen the value through Utilities.ValidDate rather than comparing it
    ''' directly.
    ''' </summary>
    Private mdtDOB As Date
    Private mdtAdmitDate As Date
    Private mstrPayer As String = ""
    Private mstrInsuranceID As String = ""
    Private mstrComments As String = ""
    Private mPatientInfoSource As skPatientInfoSource
    Private mintServerID As Integer = 0
    Private mstrRHAID As String = ""
    ''' <summary>
    ''' Every constructor creates this collection, and IsEmpty, CommentsOnly and Clone dereference
    ''' it without a null check. Assigning Nothing through CustomFields therefore breaks Clone.
    ''' </summary>
    Private mobjCustomFields As SkateLib.cCustomFields
    Private mstrAssignedPages As String = ""
    Private mstrPageRange As String = ""
    Private mflgIsResolved As Boolean = False
    Private mstrRefID1_Deprecated As String = ""
    Private mstrRefID2_Deprecated As String = ""
    Private mflgIsToBeExported As Boolean = False

    Public Property IsToBeExported() As Boolean
        Get
            Return mflgIsToBeExported
        End Get
        Set(ByVal Value As Boolean)
            mflgIsToBeExported = Value
        End Set
    End Property
    Public Property RefID1_Deprecated() As String
        Get
            Return mstrRefID1_Deprecated
        End Get
        Set(ByVal Value As String)
            mstrRefID1_Deprecated = Value
        End Set
    End Property
    Public Property RefID2_Deprecated() As String
        Get
            Return mstrRefID2_Deprecated
        End Get
        Set(ByVal Value As String)
            mstrRefID2_Deprecated = Value
        End Set
    End Property
    Public Property IsResolved() As Boolean
        Get
            Return mflgIsResolved
        End Get
        Set(ByVal Value As Boolean)
            mflgIsResolved = Value
        End Set
    End Property

    ''' <summary>
    ''' Each constructor leaves unspecified fields at their initial values and gives the record its
    ''' own empty custom-field collection.
    ''' </summary>
    Public Sub New()
        mobjCustomFields = New SkateLib.cCustomFields
    End Sub

    Public Sub New(ByVal pPatientIndex As Integer)
        mintPatientIndex = pPatientIndex
        mobjCustomFields = New SkateLib.cCustomFields
    End Sub

    ''' <summary>
    ''' Fills the visit, name, account, date, payer and site fields. PatientIndex stays 0 in this
    ''' overload.
    ''' </summary>
    Public Sub New(ByVal pHL7_VisitID As Integer, ByVal pVisitID As Integer, ByVal pLName As String, ByVal pFName As String, ByVal pAcctNo As String, ByVal pMRN As String, ByVal pDOB As Date, ByVal pAdmitDate As Date, ByVal pPayer As String, ByVal pInsID As String, ByVal pSiteID As String)

        mintHL7_VisitID = pHL7_VisitID
        mintVisitID = pVisitID
        mstrLastName = pLName
        mstrFirstName = pFName
        mstrAccountNumber = pAcctNo
        mstrMRN = pMRN
        mdtDOB = pDOB
        mdtAdmitDate = pAdmitDate
        mstrPayer = pPayer
        mstrInsuranceID = pInsID
        mstrSiteID = pSiteID

        mobjCustomFields = New SkateLib.cCustomFields

    End Sub

    ''' <summary>
    ''' Same as the previous overload, but it takes PatientIndex instead of SiteID, so SiteID stays
    ''' empty here.
    ''' </summary>
    Public Sub New(ByVal pPatientIndex As Integer, ByVal pHL7_VisitID As Integer, ByVal pVisitID As Integer, ByVal pLName As String, ByVal pFName As String, ByVal pAcctNo As String, ByVal pMRN As String, ByVal pDOB As Date, ByVal pAdmitDate As Date, ByVal pPayer As String, ByVal pInsID As String)

        mintPatientIndex = pPatientIndex
        mintHL7_VisitID = pHL7_VisitID
        mintVisitID = pVisitID
        mstrLastName = pLName
        mstrFirstName = pFName
        mstrAccountNumber = pAcctNo
        mstrMRN = pMRN
        mdtDOB = pDOB
        mdtAdmitDate = pAdmitDate
        mstrPayer = pPayer
        mstrInsuranceID = pInsID

        mobjCustomFields = New SkateLib.cCustomFields

    End Sub



    Public Property PatientIndex() As Integer
        Get
            Return mintPatientIndex
        End Get
        Set(ByVal value As Integer)
            mintPatientIndex = value
        End Set
    End Property

    Public Property HL7_VisitID() As Integer
        Get
            Return (mintHL7_VisitID)
        End Get
        Set(ByVal value As Integer)
            mintHL7_VisitID = value
        End Set
    End Property

    Public Property VisitID() As Integer
        Get
            Return (mintVisitID)
        End Get
        Set(ByVal value As Integer)
            mintVisitID = value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return (mstrLastName)
        End Get
        Set(ByVal value As String)
            mstrLastName = value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return (mstrFirstName)
        End Get
        Set(ByVal value As String)
            mstrFirstName = value
        End Set
    End Property

    Public Property AccountNumber() As String
        Get
            Return (mstrAccountNumber)
        End Get
        Set(ByVal value As String)
            mstrAccountNumber = value
        End Set
    End Property


    Public Property MRN() As String
        Get
            Return (mstrMRN)
        End Get
        Set(ByVal value As String)
            mstrMRN = value
        End Set
    End Property


    Public Property SiteID() As String
        Get
            Return (mstrSiteID)
        End Get
        Set(ByVal value As String)
            mstrSiteID = value
        End Set
    End Property


    Public Property DOB() As Date
        Get
            Return (mdtDOB)
        End Get
        Set(ByVal value As Date)
            mdtDOB = value
        End Set
    End Property


    Public Property AdmitDate() As Date
        Get
            Return (mdtAdmitDate)
        End Get
        Set(ByVal value As Date)
            mdtAdmitDate = value
        End Set
    End Property


    Public Property Payer() As String
        Get
            Return (mstrPayer)
        End Get
        Set(ByVal value As String)
            mstrPayer = value
        End Set
    End Property


    Public Property InsuranceID() As String
        Get
            Return (mstrInsuranceID)
        End Get
        Set(ByVal value As String)
            mstrInsuranceID = value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return (mstrComments)
        End Get
        Set(ByVal value As String)
            mstrComments = value
        End Set
    End Property

    Public ReadOnly Property PatientInfoSource() As skPatientInfoSource
        Get
            ' The visit ID takes priority over the HL7 visit ID. For example, VisitID 5 with
            ' HL7_VisitID 17 gives skUser (2), VisitID 0 with HL7_VisitID 17 gives skHL7 (1), and
            ' both at 0 gives skNew (0).
            If mintVisitID > 0 Then
                Return skPatientInfoSource.skUser
            ElseIf mintHL7_VisitID > 0 Then
                Return skPatientInfoSource.skHL7
            Else
                Return skPatientInfoSource.skNew
            End If
        End Get
    End Property

    Public ReadOnly Property ValidEntry() As Boolean
        Get
            ' A record counts as usable if it has a last name or a comment. For example, a blank
            ' name with the comment "see chart" still returns True. Or evaluates both lengths
            ' every time.
            If mstrLastName.Length > 0 Or mstrComments.Length > 0 Then
                Return (True)
            Else
                Return (False)
            End If
        End Get
    End Property

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' On Error Resume Next makes a failing check continue with the following statement
            ' instead of raising an exception out of the getter.
            On Error Resume Next
            Dim f As Integer
            ' The record is not empty as soon as any checked field has content. SiteID, AdmitDate,
            ' ServerID, RHAID and the page fields are not examined, so a record holding only a
            ' SiteID still reports True.
            If mstrLastName.Length > 0 Then
                Return (False)
            End If
            If mstrFirstName.Length > 0 Then
                Return (False)
            End If
            If mstrAccountNumber.Length > 0 Then
                Return (False)
            End If
            If mstrMRN.Length > 0 Then
                Return (False)
            End If
            ' check the setting of dtDOB
            If Utilities.ValidDate(mdtDOB) Then
                Return (False)
            End If
            If mstrInsuranceID.Length > 0 Then
                Return (False)
            End If
            If mstrPayer.Length > 0 Then
                Return (False)
            End If
            If mstrComments.Length > 0 Then
                Return (False)
            End If
            ' Custom fields count only through their ActualValue. A collection of three entries,
            ' all with empty values, leaves the record empty.
            If mobjCustomFields.Count > 0 Then
                For f = 0 To mobjCustomFields.Count - 1
                    If mobjCustomFields.Item(f).ActualValue.Length > 0 Then
                        Return (False)
                    End If
                Next f
            End If
            ' Reached only when every check above found nothing.
            Return (True)
        End Get
    End Property

    Public ReadOnly Property CommentsOnly() As Boolean
        Get
            ' This uses the same checks as IsEmpty, except Comments is tested last and decides the
            ' result.
            On Error Resume Next
            Dim f As Integer
            If mstrLastName.Length > 0 Then
                Return (False)
            End If
            If mstrFirstName.Length > 0 Then
                Return (False)
            End If
            If mstrAccountNumber.Length > 0 Then
                Return (False)
            End If
            If mstrMRN.Length > 0 Then
                Return (False)
            End If
            ' check the setting of dtDOB
            If Utilities.ValidDate(mdtDOB) Then
                Return (False)
            End If
            If mstrInsuranceID.Length > 0 Then
                Return (False)
            End If
            If mstrPayer.Length > 0 Then
                Return (False)
            End If
            ' Any non-blank custom value means the record carries more than a comment.
            If mobjCustomFields.Count > 0 Then
                For f = 0 To mobjCustomFields.Count - 1
                    If mobjCustomFields.Item(f).ActualValue.Length > 0 Then
                        Return (False)
                    End If
                Next f
            End If
            ' At this point every other checked field is blank. A comment of "moved" gives True,
            ' while no comment gives False, because an entirely empty record is not "comments
            ' only".
            If mstrComments.Length > 0 Then
                Return (True)
            Else
                Return (False)
            End If
        End Get
    End Property

    Public Property ServerID() As Integer
        Get
            Return (mintServerID)
        End Get
        Set(ByVal value As Integer)
            mintServerID = value
        End Set
    End Property

    Public Property RHAID() As String
        Get
            Return (mstrRHAID)
        End Get
        Set(ByVal value As String)
            mstrRHAID = value
        End Set
    End Property


    Public Property CustomFields() As cCustomFields
        Get
            Return (mobjCustomFields)
        End Get
        Set(ByVal value As cCustomFields)
            mobjCustomFields = value
        End Set
    End Property

    Public Property AssignedPages() As String
        Get
            Return (mstrAssignedPages)
        End Get
        Set(ByVal value As String)
            mstrAssignedPages = value
        End Set
    End Property

    Public Property PageRange() As String
        Get
            ' An unset range reads back as "ALL", so callers never see an empty string here. The
            ' stored field itself stays empty until assigned.
            If mstrPageRange.Length = 0 Then
                Return ("ALL")
            Else
                Return (mstrPageRange)
            End If
        End Get
        Set(ByVal value As String)
            mstrPageRange = value
        End Set
    End Property

    Public Function Clone() As Patient
        ' This constructor creates a fresh custom-field collection, which the CustomFields
        ' assignment below replaces.
        Dim pobjPatient As New Patient

        With pobjPatient
            .AccountNumber = AccountNumber
            .AdmitDate = AdmitDate
            .AssignedPages = AssignedPages
            .Comments = Comments
            ' The copy gets the collection's own Clone result rather than the same instance, so
            ' adding fields to the copy's collection does not touch this record's collection.
            .CustomFields = CustomFields.Clone()
            .DOB = DOB
            .FirstName = FirstName
            .HL7_VisitID = HL7_VisitID
            .InsuranceID = InsuranceID
            .IsToBeExported = IsToBeExported
            .LastName = LastName
            .MRN = MRN
            ' This goes through the PageRange getter, so an unset range in the source becomes the
            ' literal "ALL" stored in the copy.
            .PageRange = PageRange
            .PatientIndex = PatientIndex
            .Payer = Payer
            .RHAID = RHAID
            .ServerID = ServerID
            .SiteID = SiteID
            .VisitID = VisitID


        End With

        Return (pobjPatient)
    End Function
    Public Function GetXMLOutput() As String

        Dim pXMLTextWriter As XmlTextWriter
        Dim pMemoryStream As New IO.MemoryStream
        Dim pXML As String = ""

        ' A UTF8Encoding built with its default constructor writes no byte-order mark. The bytes
        ' decoded at the end therefore start directly with the XML declaration.
        pXMLTextWriter = New XmlTextWriter(pMemoryStream, New System.Text.UTF8Encoding)

        ' Passing True writes standalone="yes" into the declaration. The WriteWhitespace calls
        ' that follow put each element on its own line.
        pXMLTextWriter.WriteStartDocument(True)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)
        pXMLTextWriter.WriteStartElement(ELEMENT_PAYLOAD)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)
        pXMLTextWriter.WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateLib")
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)
        pXMLTextWriter.WriteElementString(ELEMENT_PAYLOADTYPE, ELEMENT_PATIENT)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)
        ' The version comes from the Windows Forms Application of the running process, not from
        ' this record.
        pXMLTextWriter.WriteElementString(ELEMENT_SOURCEVERSION, System.Windows.Forms.Application.ProductVersion.ToString)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)
        ' Now.ToString uses the current culture's date format. Readers on a machine with a
        ' different culture may parse it differently.
        pXMLTextWriter.WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteStartElement(ELEMENT_PATIENT)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_HL7VISITID, mintHL7_VisitID.ToString)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_VISITID, mintVisitID.ToString)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_LASTNAME, mstrLastName)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_FIRSTNAME, mstrFirstName)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_ACCOUNTNUMBER, mstrAccountNumber)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_MRN, mstrMRN)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_SITEID, mstrSiteID)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        ' DOB is written as a short date only. When ValidDate rejects the value, an empty element
        ' is written, and LoadXMLDoc then leaves its DOB unchanged because IsDate fails on an
        ' empty string.
        If Utilities.ValidDate(mdtDOB) Then
            pXMLTextWriter.WriteElementString(ELEMENT_DOB, mdtDOB.ToShortDateString)
        Else
            pXMLTextWriter.WriteElementString(ELEMENT_DOB, "")
        End If
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        ' AdmitDate uses the full ToString, so the time of day is kept, unlike DOB.
        If Utilities.ValidDate(mdtAdmitDate) Then
            pXMLTextWriter.WriteElementString(ELEMENT_ADMITDATE, mdtAdmitDate.ToString)
        Else
            pXMLTextWriter.WriteElementString(ELEMENT_ADMITDATE, "")
        End If

        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_PAYER, mstrPayer)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_INSURANCEID, mstrInsuranceID)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_COMMENTS, mstrComments)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        pXMLTextWriter.WriteElementString(ELEMENT_SERVERID, mintServerID.ToString)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)


        pXMLTextWriter.WriteElementString(ELEMENT_RHAID, mstrRHAID)
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)

        ' The first WriteEndElement closes Patient and the second closes Payload. They must match
        ' the two WriteStartElement calls, or WriteEndDocument closes whatever is left open.
        pXMLTextWriter.WriteEndElement()

        pXMLTextWriter.WriteEndElement()
        pXMLTextWriter.WriteWhitespace(ControlChars.CrLf)
        pXMLTextWriter.WriteEndDocument()
        ' Flush pushes buffered text into the MemoryStream. Without it, Length could be smaller
        ' than the document and the output would be cut short.
        pXMLTextWriter.Flush()


        ' Output
        Dim bytOutput() As Byte
        ' ReDim takes the upper bound, so Length - 1 gives exactly Length bytes, e.g. a 512-byte
        ' stream gives bytOutput(511).
        ReDim bytOutput(CInt(pMemoryStream.Length - 1))
        pMemoryStream.Seek(0, System.IO.SeekOrigin.Begin)
        ' The stream is rewound first, because writing left its position at the end and Read would
        ' return nothing.
        pMemoryStream.Read(bytOutput, 0, CType(pMemoryStream.Length, Integer))

        ' The bytes are decoded with the same encoding the writer used, so non-ASCII names come
        ' back as the characters that were written.
        pXML = System.Text.Encoding.UTF8.GetString(bytOutput, 0, bytOutput.Length)

        ' The writer is closed only after the bytes have been copied out. Closing it also closes
        ' the MemoryStream it wraps.
        pXMLTextWriter.Close()
        Return (pXML)

    End Function

    Public Function LoadXML(ByVal pXMLString As String) As Boolean


        ' An empty string returns False without touching any field.
        If pXMLString.Length = 0 Then
            Return (False)
        Else
            Dim pXMLDoc As XmlDocument

            Try
                pXMLDoc = New XmlDocument
                ' With no resolver, external DTDs and entities referenced by the input are not
                ' fetched while parsing.
                pXMLDoc.XmlResolver = Nothing
                pXMLDoc.LoadXml(pXMLString)
            Catch Excep As Exception
                ' A parse failure returns False, and all fields keep their previous values.
                Return (False)
            End Try

            ' Only well-formed XML reaches the field-by-field load.
            Return (LoadXMLDoc(pXMLDoc))
        End If

    End Function

    Private Function LoadXMLDoc(ByVal pDoc As XmlDocument) As Boolean

        ' pData is reused as a scratch buffer for every value that needs conversion before
        ' assignment.
        Dim pData As String = ""
        Dim flgOK As Boolean = False


        ' Fields are overwritten one by one in document order. If a later read throws, the fields
        ' assigned before it keep their new values while the function returns False.
        Try

            ' Numeric fields go through Utilities.StringToInt, so whatever that helper returns for
            ' empty or non-numeric text becomes the field value.
            pData = Utilities.GetElementValue(pDoc, PATH_HL7VISITID)
            mintHL7_VisitID = Utilities.StringToInt(pData)

            pData = Utilities.GetElementValue(pDoc, PATH_VISITID)
            mintVisitID = Utilities.StringToInt(pData)

            mstrLastName = Utilities.GetElementValue(pDoc, PATH_LASTNAME)
            mstrFirstName = Utilities.GetElementValue(pDoc, PATH_FIRSTNAME)
            mstrAccountNumber = Utilities.GetElementValue(pDoc, PATH_ACCOUNTNUMBER)
            mstrMRN = Utilities.GetElementValue(pDoc, PATH_MRN)
            mstrSiteID = Utilities.GetElementValue(pDoc, PATH_SITEID)

            pData = Utilities.GetElementValue(pDoc, PATH_DOB)
            ' A value that IsDate rejects, such as the empty DOB written for an unset date, leaves
            ' the current date in place instead of clearing it. CDate uses the current culture, as
            ' GetXMLOutput did when writing.
            If IsDate(pData) Then
                mdtDOB = CDate(pData)
            End If

            pData = Utilities.GetElementValue(pDoc, PATH_ADMITDATE)
            If IsDate(pData) Then
                mdtAdmitDate = CDate(pData)
            End If

            mstrPayer = Utilities.GetElementValue(pDoc, PATH_PAYER)
            mstrInsuranceID = Utilities.GetElementValue(pDoc, PATH_INSURANCEID)
            mstrComments = Utilities.GetElementValue(pDoc, PATH_COMMENTS)

            pData = Utilities.GetElementValue(pDoc, PATH_SERVERID)
            mintServerID = Utilities.StringToInt(pData)

            mstrRHAID = Utilities.GetElementValue(pDoc, PATH_RHAID)

            ' Reached only when every read and conversion above completed without an exception.
            flgOK = True

        Catch excep As Exception
            flgOK = False
        End Try


        Return (flgOK)

    End Function

End Class
