' Holds one capture package and converts it to and from an XML transport format. The package holds
' header and tracking fields, a patient photo, fax and notification settings, patients with custom
' fields, and a list of captured documents. Constructors fill the state from scan data, from one
' output file, or from an existing package file. LoadFile and LoadXML parse XML through
' LoadXMLDoc, which overwrites the scalar fields and appends to the collections. Save calls
' BuildTransportFile once per document, and each call writes its own XML file with the document's
' image and text files embedded as Base64. ExtractImageFile and ExtractImageBytes decode those
' buffers after a load.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Collections
Imports System.Drawing
Imports System.Windows.Forms
Public Class SkatePackage
    ''' <summary>
    ''' Element names that BuildTransportFile writes. LoadXMLDoc finds the same data through the
    ''' PATH_ strings below and by child position, so renaming an element here also requires
    ''' changing the matching path or the positional index used when reading.
    ''' </summary>
    Private ELEMENT_PAYLOAD As String = "Payload"
    Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"
    Private ELEMENT_PAYLOADTYPE As String = "PayloadType"
    Private ELEMENT_SOURCEVERSION As String = "SourceVersion"
    Private ELEMENT_PAYLOADDATE As String = "PayloadDate"
    Private ELEMENT_SKATEITEM As String = "SkateItem"
    Private ELEMENT_CAPTUREID As String = "CaptureID"
    Private ELEMENT_CAPTURETYPE As String = "CaptureType"
    Private ELEMENT_TRACKNO As String = "TrackNo"
    Private ELEMENT_RHAID As String = "RHAID"
    Private ELEMENT_RHANAME As String = "RHAName"
    Private ELEMENT_CAPTUREDATE As String = "CaptureDate"
    Private ELEMENT_NUMPAGES As String = "NumPages"
    Private ELEMENT_TRANTYPE As String = "TranType"
    Private ELEMENT_SUBTRANTYPE As String = "SubTranType"
    Private ELEMENT_TRANGUID As String = "TranGUID"
    Private ELEMENT_SERVERID As String = "ServerID"
    Private ELEMENT_SERVERNAME As String = "ServerName"
    Private ELEMENT_MACHINENAME As String = "MachineName"
    Private ELEMENT_TEAMID As String = "TeamID"
    Private ELEMENT_UPLOADDIR As String = "UploadDir"
    Private ELEMENT_SOURCEPATH As String = "SourcePath"
    Private ELEMENT_PRINTSTATUS As String = "PrintStatus"
    Private ELEMENT_UPLOADFLAG As String = "UploadFlag"
    Private ELEMENT_PATIENTS As String = "Patients"
    Private ELEMENT_PATIENT As String = "Patient"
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
    Private ELEMENT_INFOSOURCE As String = "InfoSource"
    Private ELEMENT_IMAGEFILEPATH As String = "ImageFilePath"
    Private ELEMENT_IMAGEFILEBUFFER As String = "ImageFileBuffer"
    Private ELEMENT_TEXTFILEPATH As String = "TextFilePath"
    Private ELEMENT_TEXTFILEBUFFER As String = "TextFileBuffer"
    Private ELEMENT_PACKAGEFILENAME As String = "PackageFileName"
    Private ELEMENT_GROUPFILEPATH As String = "GroupFilePath"
    Private ELEMENT_COMMENTS As String = "Comments"
    Private ELEMENT_PAGERANGE As String = "PageRange"
    Private ELEMENT_EXPORTFLAG As String = "ExportFlag"
    Private ELEMENT_FORWARDASFAX As String = "ForwardAsFax"
    Private ELEMENT_FAXDESTCODE As String = "FaxDestCode"
    Private ELEMENT_FAXNUMBER As String = "FaxNumber"
    Private ELEMENT_INCLUDECOVER As String = "IncludeCover"
    Private ELEMENT_FAXSUBJECT As String = "FaxSubject"
    Private ELEMENT_FAXTO As String = "FaxTo"
    Private ELEMENT_FAXTOLOCATION As String = "FaxToLocation"
    Private ELEMENT_FAXFROM As String = "FaxFrom"
    Private ELEMENT_FAXCOMPANY As String = "FaxCompany"
    Private ELEMENT_FAXDATE As String = "FaxDate"
    Private ELEMENT_FAXMESSAGE As String = "FaxMessage"
    Private ELEMENT_FAXPAGES As String = "FaxPages"
    Private ELEMENT_FAXRECIPS As String = "FaxRecips"
    Private ELEMENT_FAXRECIP As String = "FaxRecip"
    Private ELEMENT_FAXRECIPDIALID As String = "DialID"
    Private ELEMENT_FAXRECIPGROUPNAME As String = "GroupName"
    Private ELEMENT_FAXRECIPPHONENUM As String = "PhoneNum"
    Private ELEMENT_FAXRECIPNAME As String = "RecipName"
    Private ELEMENT_NOTIFYMESSAGE As String = "NotifyMessage"
    Private ELEMENT_NOTIFYLIST As String = "NotifyList"
    Private ELEMENT_NOTIFYRECIP As String = "NotifyRecip"
    Private ELEMENT_NOTIFYRECIPID As String = "NotifyRecipID"
    Private ELEMENT_NOTIFYRECIPNAME As String = "NotifyRecipName"
    Private ELEMENT_NOTIFYRECIPTYPE As String = "NotifyRecipType"
    Private ELEMENT_CUSTOMFIELDS As String = "CustomFields"
    Private ELEMENT_CUSTOMFIELD As String = "CustomField"
    Private ELEMENT_FIELDID As String = "FieldID"
    Private ELEMENT_FIELDTYPE As String = "FieldType"
    Private ELEMENT_FIELDNAME As String = "FieldName"
    Private ELEMENT_DEFAULTVALUE As String = "DefaultValue"
    Private ELEMENT_REQUIRED As String = "Required"
    Private ELEMENT_ACTUALVALUE As String = "ActualValue"
    Private ELEMENT_DOCLIST As String = "DocumentList"
    Private ELEMENT_DOCUMENT As String = "Document"
    Private ELEMENT_DOCORDPOS As String = "DocumentOrdPos"
    Private ELEMENT_PHOTOPATFIRSTNAME As String = "PhotoPatFirstName"
    Private ELEMENT_PHOTOPATLASTNAME As String = "PhotoPatLastName"
    Private ELEMENT_PHOTOPATDOB As String = "PhotoPatDOB"
    Private ELEMENT_PHOTOPATIENTID As String = "PhotoPatientID"
    Private ELEMENT_PHOTOVISITID As String = "PhotoVisitID"
    Private ELEMENT_PHOTOHL7VISITID As String = "PhotoHL7VisitID"
    Private ELEMENT_PHOTOACCOUNTNUMBER As String = "PhotoAccountNumber"
    Private ELEMENT_PHOTOMRN As String = "PhotoMRN"
    Private ELEMENT_PHOTOADMITDATE As String = "PhotoAdmitDate"
    Private ELEMENT_PHOTOMIMETYPE As String = "PhotoMimeType"

    ''' <summary>
    ''' Absolute XPath locations that LoadXMLDoc reads. Each one mirrors the nesting that
    ''' BuildTransportFile writes: for example, CaptureID is written inside the SkateItem element,
    ''' which is opened under the Payload root, so its path is Payload, then SkateItem, then
    ''' CaptureID.
    ''' </summary>
    Private PATH_PHOTOPATFIRSTNAME As String = "/Payload/SkateItem/PhotoPatFirstName"
    Private PATH_PHOTOPATLASTNAME As String = "/Payload/SkateItem/PhotoPatLastName"
    Private PATH_PHOTOPATDOB As String = "/Payload/SkateItem/PhotoPatDOB"
    Private PATH_PHOTOPATIENTID As String = "/Payload/SkateItem/PhotoPatientID"
    Private PATH_PHOTOVISITID As String = "/Payload/SkateItem/PhotoVisitID"
    Private PATH_PHOTOHL7VISITID As String = "/Payload/SkateItem/PhotoHL7VisitID"
    Private PATH_PHOTOACCOUNTNUMBER As String = "/Payload/SkateItem/PhotoAccountNumber"
    Private PATH_PHOTOMRN As String = "/Payload/SkateItem/PhotoMRN"
    Private PATH_PHOTOADMITDATE As String = "/Payload/SkateItem/PhotoAdmitDate"
    Private PATH_PHOTOMIMETYPE As String = "/Payload/SkateItem/PhotoMimeType"
    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
    Private PATH_PAYLOADdATE As String = "/Payload/PayloadDate"
    Private PATH_CAPTURETYPE As String = "/Payload/SkateItem/CaptureType"
    Private PATH_CAPTUREID As String = "/Payload/SkateItem/CaptureID"
    Private PATH_TRACKNO As String = "/Payload/SkateItem/TrackNo"
    Private PATH_RHAID As String = "/Payload/SkateItem/RHAID"
    Private PATH_RHANAME As String = "/Payload/SkateItem/RHAName"
    Private PATH_CAPTUREDATE As String = "/Payload/SkateItem/CaptureDate"
    Private PATH_NUMPAGES As String = "/Payload/SkateItem/NumPages"
    Private PATH_TRANTYPE As String = "/Payload/SkateItem/TranType"
    Private PATH_SUBTRANTYPE As String = "/Payload/SkateItem/SubTranType"
    Private PATH_TRANGUID As String = "/Payload/SkateItem/TranGUID"
    Private PATH_SERVERID As String = "/Payload/SkateItem/ServerID"
    Private PATH_SERVERNAME As String = "/Payload/SkateItem/ServerName"
    Private PATH_MACHINENAME As String = "/Payload/SkateItem/MachineName"
    Private PATH_TEAMID As String = "/Payload/SkateItem/TeamID"
    Private PATH_UPLOADDIR As String = "/Payload/SkateItem/UploadDir"
    Private PATH_SOURCEPATH As String = "/Payload/SkateItem/SourcePath"
    Private PATH_PRINTSTATUS As String = "/Payload/SkateItem/PrintStatus"
    Private PATH_UPLOADFLAG As String = "/Payload/SkateItem/UploadFlag"
    Private PATH_PATIENT As String = "/Payload/SkateItem/Patients/Patient"
    Private PATH_IMAGEFILEPATH As String = "/Payload/SkateItem/ImageFilePath"
    Private PATH_IMAGEFILEBUFFER As String = "/Payload/SkateItem/ImageFileBuffer"
    Private PATH_TEXTFILEPATH As String = "/Payload/SkateItem/TextFilePath"
    Private PATH_TEXTFILEBUFFER As String = "/Payload/SkateItem/TextFileBuffer"
    Private PATH_PACKAGEFILENAME As String = "/Payload/SkateItem/PackageFileName"
    Private PATH_GROUPFILEPATH As String = "/Payload/SkateItem/GroupFilePath"
    Private PATH_COMMENTS As String = "/Payload/SkateItem/Comments"
    Private PATH_NOTIFYMESSAGE As String = "/Payload/SkateItem/NotifyMessage"
    Private PATH_FORWARDASFAX As String = "/Payload/SkateItem/ForwardAsFax"
    Private PATH_FAXDESTCODE As String = "/Payload/SkateItem/FaxDestCode"
    Private PATH_FAXNUMBER As String = "/Payload/SkateItem/FaxNumber"
    Private PATH_INCLUDECOVER As String = "/Payload/SkateItem/IncludeCover"
    Private PATH_FAXSUBJECT As String = "/Payload/SkateItem/FaxSubject"
    Private PATH_FAXTO As String = "/Payload/SkateItem/FaxTo"
    Private PATH_FAXTOLOCATION As String = "/Payload/SkateItem/FaxToLocation"
    Private PATH_FAXFROM As String = "/Payload/SkateItem/FaxFrom"
    Private PATH_FAXCOMPANY As String = "/Payload/SkateItem/FaxCompany"
    Private PATH_FAXDATE As String = "/Payload/SkateItem/FaxDate"
    Private PATH_FAXMESSAGE As String = "/Payload/SkateItem/FaxMessage"
    Private PATH_FAXPAGES As String = "/Payload/SkateItem/FaxPages"
    Private PATH_FAXRECIP As String = "/Payload/SkateItem/FaxRecips/FaxRecip"
    Private PATH_NOTIFYRECIP As String = "/Payload/SkateItem/NotifyList/NotifyRecip"
    ''' <summary>
    ''' Unlike the other paths, this one is relative. LoadXMLDoc selects it from each Patient node
    ''' in turn, so every custom field stays attached to the patient it was written under.
    ''' </summary>
    Private PATH_CUSTOMFIELD As String = "CustomFields/CustomField"
    Private PATH_DOCUMENT As String = "/Payload/SkateItem/DocumentList/Document"
    Private PATH_DOCORDPOS As String = "/Payload/SkateItem/DocumentOrdPos"

    'INI File Settings
    Private INISECTION_MAIN As String = "GaltaTec"
    Private INISECTION_FILE As String = "Page 1"
    Private INIENTRY_SOURCEPATH As String = "Document name"
    Private INIENTRY_NUMPAGES As String = "Total number of pages"
    Private INIENTRY_PRINTSTATUS As String = "Print status"
    Private INIENTRY_IMAGEFILEPATH As String = "FileName"
    Private INIENTRY_TEXTFILEPATH As String = "TextFileName"
    ''' <summary>
    ''' Set only by the constructors that take a Logger. LoadXML is the only handler in this class
    ''' that checks it for Nothing before writing an entry.
    ''' </summary>
    Private mobjLog As Logger
    ''' <summary>
    ''' Page frames handed to the scan constructor, whose Count becomes the package page count
    ''' there. Apart from that, the class only stores the list and exposes it.
    ''' </summary>
    Private mImages As ArrayList
    ''' <summary>
    ''' Passed through Utilities.EnsureBackSlash by the constructors that take a directory, and then
    ''' joined directly to the file name in PackageFilePath. It stays empty with the first two
    ''' constructors, so the generated path is just the bare file name.
    ''' </summary>
    Private mstrWorkingDir As String = ""
    ''' <summary>
    ''' Cached full path of the package file. It is filled lazily by PackageFilePath unless a
    ''' constructor or caller sets it first; the load constructor sets it to the file it opens.
    ''' </summary>
    Private mstrPackageFilePath As String = ""
    Private mstrPackageFileName As String = ""
    ''' <summary>
    ''' GenerateFileName assigns this as a side effect, using the timestamp-plus-random stem of the
    ''' package name. The capture ID and the file name therefore agree until one of them is changed
    ''' on its own or LoadXMLDoc replaces the ID from a file.
    ''' </summary>
    Private mstrCaptureID As String = ""
    Private mstrPayloadSource As String = "SkateClient"
    Private mstrPayloadType As String = "UploadPackage"
    ''' <summary>
    ''' Captured when the object is created. BuildTransportFile writes Application.ProductVersion
    ''' directly, so a version loaded into this field from a file does not travel into files saved
    ''' afterwards.
    ''' </summary>
    Private mstrSourceVersion As String = Application.ProductVersion.ToString
    ''' <summary>
    ''' Defaults to the construction time. When this holds a date with a year before 2000,
    ''' BuildTransportFile writes the current time instead.
    ''' </summary>
    Private mdtPayloadDate As DateTime = Now
    Private mobjDocList As CaptureDocList
    Private mCaptureType As skCaptureTypes
    Private mintTrackNo As Integer = 0
    Private mstrRHAID As String = ""
    Private mstrRHAName As String = ""
    Private mdtCaptureDate As DateTime
    Private mintNumPages As Integer = 0
    Private mstrTranType As String = "SK"
    Private mstrSubTranType As String = ""
    ''' <summary>
    ''' Filled by ResolveGUID at the end of every constructor when still empty. LoadXMLDoc
    ''' overwrites it only with non-empty text, so a GUID read from a file survives the load.
    ''' </summary>
    Private mstrTranGUID As String = ""
    Private mintServerID As Integer = 0
    Private mstrServerName As String = ""
    Private mstrMachineName As String = ""
    Private mstrTeamID As String = ""
    Private mstrUploadDir As String = ""
    Private mstrPhotoPatFirstName As String = ""
    Private mstrPhotoPatLastName As String = ""
    Private mdtPhotoPatDOB As Date
    Private mstrPhotoPatientID As String = ""
    Private mintPhotoVisitID As Integer = 0
    Private mintPhotoHL7VisitID As Integer = 0
    ''' <summary>
    ''' Default image type label written as PhotoMimeType. LoadXMLDoc replaces it with whatever the
    ''' element yields, even when that text is empty.
    ''' </summary>
    Private mstrPhotoMimeType As String = "jpeg"
    Private mstrPhotoAccountNumber As String = ""
    Private mstrPhotoMRN As String = ""
    Private mdtPhotoAdmitDate As Date
    ''' <summary>
    ''' Encoded into ImageFileBuffer by BuildTransportFile only when the package CaptureType is
    ''' Photo. LoadXMLDoc does not rebuild this image; the loaded bytes stay as Base64 text in
    ''' mstrImageFileBuffer.
    ''' </summary>
    Private mimgPhoto As Image
    Private mstrRefID1 As String = ""
    Private mstrRefID2 As String = ""
    Private mstrComments As String = ""
    Private mflgForwardAsFax As Boolean = False
    Private mintFaxDestCode As Integer = 0
    Private mstrFaxNumber As String = ""
    Private mflgIncludeCover As Boolean = False
    Private mstrFaxSubject As String = ""
    Private mstrFaxTo As String = ""
    Private mstrFaxToLocation As String = ""
    Private mstrFaxFrom As String = ""
    Private mstrFaxCompany As String = ""
    Private mdtFaxDate As Date
    Private mstrFaxMessage As String = ""
    Private mstrFaxPages As String = ""
    Private mobjFaxRecips As cFaxRecips
    Private mstrSourcePath As String = ""
    Private mstrImageFilePath As String = ""
    ''' <summary>
    ''' Base64 text of the embedded image as read by LoadXMLDoc. It is consumed by ExtractImageFile
    ''' and ExtractImageBytes. BuildTransportFile never writes this field back and re-encodes from
    ''' the photo or from the files on disk instead.
    ''' </summary>
    Private mstrImageFileBuffer As String = ""
    Private mstrTextFilePath As String = ""
    ''' <summary>
    ''' Base64 text of the embedded text file from a load. ExtractImageFile decodes it when asked
    ''' for skFileTypes.TextFile.
    ''' </summary>
    Private mstrTextFileBuffer As String = ""
    ''' <summary>
    ''' Ordinal of the document whose transport file was loaded, taken from DocumentOrdPos. When
    ''' saving, BuildTransportFile writes the position it was called with, not this field.
    ''' </summary>
    Private mintDocOrdPos As Integer = 0
    Private mobjPatients As Patients
    Private mobjNotifyList As cNotifyList
    Private mstrNotifyMessage As String = ""
    Private mstrPrintStatus As String = ""
    ''' <summary>
    ''' Written as "True" or "False" through Boolean.ToString, and read back with
    ''' Utilities.StringToBool.
    ''' </summary>
    Private mflgUploaded As Boolean = False
    ''' <summary>
    ''' Saved in XML as its integer value, from PDFPrint = 0 through NETPrint = 6. PhotoAssign is an
    ''' alias sharing Photo's value 3, so the two cannot be told apart once saved or loaded.
    ''' </summary>
    Public Enum skCaptureTypes
        PDFPrint
        TIFFScan
        MultiSource
        Photo
        BWHighContrast
        XPSPrint
        NETPrint
        PhotoAssign = Photo
    End Enum
    ''' <summary>
    ''' Selects which Base64 buffer ExtractImageFile decodes: the image buffer or the text buffer.
    ''' </summary>
    Public Enum skFileTypes
        ImageFile
        TextFile
    End Enum

    Public Property PayloadSource() As String
        Get
            Return mstrPayloadSource
        End Get
        Set(value As String)
            mstrPayloadSource = value
        End Set
    End Property

    Public Property PayloadType() As String
        Get
            Return mstrPayloadType
        End Get
        Set(value As String)
            mstrPayloadType = value
        End Set
    End Property

    Public Property PhotoPatFirstName() As String
        Get
            Return mstrPhotoPatFirstName
        End Get
        Set(value As String)
            mstrPhotoPatFirstName = value
        End Set
    End Property

    Public Property PhotoPatLastName() As String
        Get
            Return mstrPhotoPatLastName
        End Get
        Set(value As String)
            mstrPhotoPatLastName = value
        End Set
    End Property

    Public Property PhotoPatDOB() As Date
        Get
            Return mdtPhotoPatDOB
        End Get
        Set(value As Date)
            mdtPhotoPatDOB = value
        End Set
    End Property

    Public Property PhotoPatientID() As String
        Get
            Return mstrPhotoPatientID
        End Get
        Set(value As String)
            mstrPhotoPatientID = value
        End Set
    End Property

    Public Property PhotoVisitID() As Integer
        Get
            Return mintPhotoVisitID
        End Get
        Set(value As Integer)
            mintPhotoVisitID = value
        End Set
    End Property

    Public Property PhotoHL7VisitID() As Integer
        Get
            Return mintPhotoHL7VisitID
        End Get
        Set(value As Integer)
            mintPhotoHL7VisitID = value
        End Set
    End Property

    Public Property PatientPhoto() As Image
        Get
            Return mimgPhoto
        End Get

        Set(value As Image)
            mimgPhoto = value
        End Set
    End Property

    Public Property PhotoMimeType() As String
        Get
            Return mstrPhotoMimeType
        End Get

        Set(value As String)
            mstrPhotoMimeType = value
        End Set
    End Property

    Public Property PhotoAccountNumber() As String
        Get
            Return mstrPhotoAccountNumber
        End Get

        Set(value As String)
            mstrPhotoAccountNumber = value
        End Set
    End Property

    Public Property PhotoMRN() As String
        Get
            Return mstrPhotoMRN
        End Get

        Set(value As String)
            mstrPhotoMRN = value
        End Set
    End Property

    Public Property PhotoAdmitDate() As Date
        Get
            Return mdtPhotoAdmitDate
        End Get

        Set(value As Date)
            mdtPhotoAdmitDate = value
        End Set
    End Property

    Public Property CaptureID() As String
        Get
            Return mstrCaptureID
        End Get
        Set(value As String)
            mstrCaptureID = value
        End Set
    End Property

    Public Property DocumentOrdPosition() As Integer
        Get
            Return mintDocOrdPos
        End Get
        Set(value As Integer)
            mintDocOrdPos = value
        End Set
    End Property

    Public Property FaxRecipients() As cFaxRecips
        Get
            Return mobjFaxRecips
        End Get

        Set(value As cFaxRecips)
            mobjFaxRecips = value
        End Set
    End Property

    Public Property DocumentList() As CaptureDocList
        Get
            Return mobjDocList
        End Get

        Set(value As CaptureDocList)
            mobjDocList = value
        End Set
    End Property

    ''' <summary>
    ''' Treats the first character of PayloadSource as a major version digit and reports whether it
    ''' is below 8. "7Client" parses to 7, giving True. For the default "SkateClient", CInt("S")
    ''' throws, the handler finds 0 and substitutes 8, giving False. An empty source throws in
    ''' Substring and also ends as 8. A leading "0" parses without error, stays 0, and counts as
    ''' below 8.
    ''' </summary>
    Public ReadOnly Property PreRP8Version() As Boolean
        Get
            Dim strMajorFirstChar As String = ""
            Dim intMajorVersion As Integer = 0
            Dim flgPreRP8 As Boolean = False
            '
            Try
                strMajorFirstChar = mstrPayloadSource.Substring(0, 1)
                intMajorVersion = CInt(strMajorFirstChar)
            Catch ex As Exception
                ' Reached only on a failed parse, when the variable still holds its initial 0, so
                ' an unreadable source is treated as version 8.
                If intMajorVersion = 0 Then intMajorVersion = 8
            End Try
            flgPreRP8 = (intMajorVersion < 8)
            '
            Return flgPreRP8
        End Get
    End Property

    ''' <summary>
    ''' Replacing the list here does not change NumPages, which only the scan constructor derives
    ''' from the list's Count.
    ''' </summary>
    Public Property ScannedImageFrames() As ArrayList
        Get
            Return mImages
        End Get

        Set(value As ArrayList)
            mImages = value
        End Set
    End Property

    ''' <summary>
    ''' Package-level type that chooses how BuildTransportFile fills ImageFileBuffer. The
    ''' CaptureType element in each file comes from that file's own document instead.
    ''' </summary>
    Public Property CaptureType() As skCaptureTypes
        Get
            Return mCaptureType
        End Get
        Set(value As skCaptureTypes)
            mCaptureType = value
        End Set
    End Property

    Public Property TrackNo() As Integer
        Get
            Return mintTrackNo
        End Get
        Set(value As Integer)
            mintTrackNo = value
        End Set
    End Property

    Public Property RHAID() As String
        Get
            Return mstrRHAID
        End Get

        Set(value As String)
            mstrRHAID = value
        End Set
    End Property

    Public Property RHAName() As String
        Get
            Return mstrRHAName
        End Get
        Set(value As String)
            mstrRHAName = value
        End Set
    End Property

    ''' <summary>
    ''' Package-level date. Saved files take CaptureDate from each document rather than from this
    ''' property.
    ''' </summary>
    Public Property CaptureDate() As Date
        Get
            Return mdtCaptureDate
        End Get

        Set(value As Date)
            mdtCaptureDate = value
        End Set
    End Property

    ''' <summary>
    ''' Package-level page count. BuildTransportFile writes each document's own NumPages instead of
    ''' this value.
    ''' </summary>
    Public Property NumPages() As Integer
        Get
            Return mintNumPages
        End Get
        Set(value As Integer)
            mintNumPages = value
        End Set
    End Property

    Public Property TranType() As String
        Get
            Return mstrTranType
        End Get
        Set(value As String)
            mstrTranType = value
        End Set
    End Property

    Public Property SubTranType() As String
        Get
            Return mstrSubTranType
        End Get

        Set(value As String)
            mstrSubTranType = value
        End Set
    End Property

    Public Property TranGUID() As String
        Get
            Return mstrTranGUID
        End Get
        Set(value As String)
            mstrTranGUID = value
        End Set
    End Property

    Public Property ServerID() As Integer
        Get
            Return mintServerID
        End Get

        Set(value As Integer)
            mintServerID = value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return mstrServerName
        End Get
        Set(value As String)
            mstrServerName = value
        End Set
    End Property

    Public Property MachineName() As String
        Get
            Return mstrMachineName
        End Get
        Set(value As String)
            mstrMachineName = value
        End Set
    End Property

    Public Property TeamID() As String
        Get
            Return mstrTeamID
        End Get

        Set(value As String)
            mstrTeamID = value
        End Set
    End Property

    Public Property UploadDir() As String
        Get
            Return mstrUploadDir
        End Get
        Set(value As String)
            mstrUploadDir = value
        End Set
    End Property

    Public Property ReferenceID1() As String
        Get
            Return mstrRefID1
        End Get

        Set(value As String)
            mstrRefID1 = value
        End Set
    End Property

    Public Property ReferenceID2() As String
        Get
            Return mstrRefID2
        End Get

        Set(value As String)
            mstrRefID2 = value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return mstrComments
        End Get
        Set(value As String)
            mstrComments = value
        End Set
    End Property

    ''' <summary>
    ''' Package-level source. Each saved file writes its document's SourcePath, and LoadXMLDoc
    ''' restores this field from the top-level SourcePath element.
    ''' </summary>
    Public Property SourcePath() As String
        Get
            Return mstrSourcePath
        End Get

        Set(value As String)
            mstrSourcePath = value
        End Set
    End Property

    Public Property SourceVersion() As String
        Get
            Return mstrSourceVersion
        End Get
        Set(value As String)
            mstrSourceVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the constructors and by LoadXMLDoc. BuildTransportFile embeds the file named by the
    ''' document's own ImageFilePath, not this one.
    ''' </summary>
    Public Property ImageFilePath() As String
        Get
            Return mstrImageFilePath
        End Get
        Set(value As String)
            mstrImageFilePath = value
        End Set
    End Property

    Public Property ImageFileBuffer() As String
        Get
            Return mstrImageFileBuffer
        End Get
        Set(value As String)
            mstrImageFileBuffer = value
        End Set
    End Property

    Public Property TextFilePath() As String
        Get
            Return mstrTextFilePath
        End Get
        Set(value As String)
            mstrTextFilePath = value
        End Set
    End Property

    Public Property TextFileBuffer() As String
        Get
            Return mstrTextFileBuffer
        End Get

        Set(value As String)
            mstrTextFileBuffer = value
        End Set
    End Property

    ''' <summary>
    ''' LoadXMLDoc restores this from the top-level PrintStatus element, which BuildTransportFile
    ''' writes from the saved document rather than from this field.
    ''' </summary>
    Public Property PrintStatus() As String
        Get
            Return mstrPrintStatus
        End Get
        Set(value As String)
            mstrPrintStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the path on first read. It generates a name if none exists, which also resets
    ''' CaptureID through GenerateFileName, prefixes the working directory, and caches the result.
    ''' Later reads return the cached path even if PackageFileName changes afterwards. A path
    ''' assigned through the setter is returned unchanged.
    ''' </summary>
    Public Property PackageFilePath() As String
        Get
            If mstrPackageFilePath.Length = 0 Then
                If mstrPackageFileName.Length = 0 Then
                    mstrPackageFileName = GenerateFileName()
                End If
                mstrPackageFilePath = mstrWorkingDir & mstrPackageFileName
                Return mstrPackageFilePath
            Else
                Return mstrPackageFilePath
            End If
        End Get
        Set(value As String)
            mstrPackageFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Plain accessor with no lazy generation. Read PackageFilePath first whenever a generated name
    ''' is needed.
    ''' </summary>
    Public Property PackageFileName() As String
        Get
            Return mstrPackageFileName
        End Get
        Set(value As String)
            mstrPackageFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only reference to the current collection. Only ClearPatientList swaps it, so a
    ''' reference taken earlier keeps pointing at the replaced collection.
    ''' </summary>
    Public ReadOnly Property PatientList() As Patients
        Get
            Return mobjPatients
        End Get
    End Property

    Public Property NotificationList() As cNotifyList
        Get
            Return mobjNotifyList
        End Get

        Set(value As cNotifyList)
            mobjNotifyList = value
        End Set
    End Property

    Public Property NotificationMessage() As String
        Get
            Return mstrNotifyMessage
        End Get
        Set(value As String)
            mstrNotifyMessage = value
        End Set
    End Property

    Public Property Uploaded() As Boolean
        Get
            Return mflgUploaded
        End Get
        Set(value As Boolean)
            mflgUploaded = value
        End Set
    End Property

    Public Property ForwardAsFax() As Boolean
        Get
            Return mflgForwardAsFax
        End Get

        Set(value As Boolean)
            mflgForwardAsFax = value
        End Set
    End Property

    Public Property FaxDestCode() As Integer
        Get
            Return mintFaxDestCode
        End Get

        Set(value As Integer)
            mintFaxDestCode = value
        End Set
    End Property

    Public Property FaxNumber() As String
        Get
            Return mstrFaxNumber
        End Get
        Set(value As String)
            mstrFaxNumber = value
        End Set
    End Property

    Public Property IncludeCover() As Boolean
        Get
            Return mflgIncludeCover
        End Get

        Set(value As Boolean)
            mflgIncludeCover = value
        End Set
    End Property

    Public Property FaxSubject() As String
        Get
            Return mstrFaxSubject
        End Get

        Set(value As String)
            mstrFaxSubject = value
        End Set
    End Property

    Public Property FaxTo() As String
        Get
            Return mstrFaxTo
        End Get

        Set(value As String)
            mstrFaxTo = value
        End Set
    End Property

    Public Property FaxToLocation() As String
        Get
            Return mstrFaxToLocation
        End Get

        Set(value As String)
            mstrFaxToLocation = value
        End Set
    End Property

    Public Property FaxFrom() As String
        Get
            Return mstrFaxFrom
        End Get

        Set(value As String)
            mstrFaxFrom = value
        End Set
    End Property

    Public Property FaxCompany() As String
        Get
            Return mstrFaxCompany
        End Get

        Set(value As String)
            mstrFaxCompany = value
        End Set
    End Property

    Public Property FaxDate() As Date
        Get
            Return mdtFaxDate
        End Get

        Set(value As Date)
            mdtFaxDate = value
        End Set
    End Property

    Public Property FaxMessage() As String
        Get
            Return mstrFaxMessage
        End Get

        Set(value As String)
            mstrFaxMessage = value
        End Set
    End Property

    Public Property FaxPages() As String
        Get
            Return mstrFaxPages
        End Get

        Set(value As String)
            mstrFaxPages = value
        End Set
    End Property

    Public Event DocumentAdded(ByVal OrdinalPosition As Integer)

    ''' <summary>
    ''' Raised by RemoveDocument after the list has already dropped the document at that ordinal.
    ''' </summary>
    Public Event DocumentRemoved(ByVal OrdinalPosition As Integer)

#Region " Initializers "
    'Stand Alone Constructor (Use when passing complete or partial XML document)
    Public Sub New()
        ' Initialize object
        mdtCaptureDate = Now()
        ' No file name is generated in this constructor. PackageFilePath creates one on first
        ' read, and with an empty working directory the result is a bare name relative to the
        ' current directory.
        mobjPatients = New Patients()
        mobjNotifyList = New cNotifyList
        mobjDocList = New CaptureDocList
        mobjFaxRecips = New cFaxRecips
        ' Each constructor calls this last, so it only supplies a GUID when nothing earlier set
        ' one.
        ResolveGUID()
    End Sub

    'Stand Alone Constructor (Use when passing complete or partial XML document)
    Public Sub New(ByRef pLog As Logger)
        'Save Logger
        Me.mobjLog = pLog
        ' Initialize object
        mdtCaptureDate = Now()
        ' Same setup as the parameterless constructor, but the logger is kept for the exception
        ' handlers.
        mobjPatients = New Patients()
        mobjNotifyList = New cNotifyList
        mobjDocList = New CaptureDocList
        mobjFaxRecips = New cFaxRecips
        ResolveGUID()
    End Sub

    'Initialize for image data
    Public Sub New(ByVal pWorkingDir As String, ByRef pLog As Logger)

        'Save Logger
        Me.mobjLog = pLog

        ' Save Working Directory Path
        mstrWorkingDir = Utilities.EnsureBackSlash(pWorkingDir)

        'Initialize
        mdtCaptureDate = Now()
        ' Generating the name here also fixes CaptureID at construction, rather than at the first
        ' save.
        mstrPackageFileName = GenerateFileName()

        'Instantiate Patient List
        mobjPatients = New Patients
        mobjNotifyList = New cNotifyList
        mobjDocList = New CaptureDocList
        mobjFaxRecips = New cFaxRecips
        ResolveGUID()
    End Sub

    'Initialize for use when loading a package file
    Public Sub New(ByVal pWorkingDir As String, ByVal pPackageFilePath As String, ByRef pLog As Logger)

        'Save Logger
        Me.mobjLog = pLog

        ' Save Working Directory Path
        mstrWorkingDir = Utilities.EnsureBackSlash(pWorkingDir)

        'Initialize
        mdtCaptureDate = Now()

        'Initialize
        mstrPackageFilePath = pPackageFilePath

        'Instantiate Patient List
        mobjPatients = New Patients
        ' The collections must exist before LoadFile runs, because LoadXMLDoc appends documents,
        ' fax recipients and notify recipients to them.
        mobjNotifyList = New cNotifyList
        mobjDocList = New CaptureDocList
        mobjFaxRecips = New cFaxRecips

        'Try to load it
        LoadFile(mstrPackageFilePath)
        ' Runs after LoadFile so that a TranGUID read from the file is kept, and a new one is made
        ' only when the file had none. The Boolean from LoadFile is discarded, so the object is
        ' built whether or not the load worked.
        ResolveGUID()
    End Sub

    ''' <summary>
    ''' Wraps one already produced output file. That file becomes the only CaptureDoc, so Save
    ''' writes exactly one transport file, and its image buffer is read from outputFilePath.
    ''' </summary>
    Public Sub New(ByVal pWorkingDir As String, ByVal outputFilePath As String, ByVal pGroupCount As Integer, ByRef pLog As Logger)
        ' Save Logger
        Me.mobjLog = pLog

        ' Save Working Directory Path
        mstrWorkingDir = Utilities.EnsureBackSlash(pWorkingDir)

        ' Initialize
        mdtCaptureDate = Now()
        mstrPackageFileName = GenerateFileName()
        mstrPrintStatus = "success"
        mstrImageFilePath = outputFilePath

        'Make a call to the central collection
        mobjPatients = New Patients
        mobjNotifyList = New cNotifyList
        mobjDocList = New CaptureDocList
        Dim xDoc As New CaptureDoc(outputFilePath)
        ' The document returned by the list replaces the local reference. The -1 is the same
        ' ordinal value AddDocument passes by default.
        xDoc = mobjDocList.Add(xDoc, -1)
        mobjFaxRecips = New cFaxRecips
        ResolveGUID()
    End Sub

    'Initialize for use when creating a new package
    Public Sub New(ByVal pWorkingDir As String, ByVal pScanFilePath As String, ByVal pScanFileData As ArrayList, ByVal pCaptureType As skCaptureTypes, ByRef pLog As Logger)

        'Save Logger
        Me.mobjLog = pLog

        ' pScanFileData must be non-null, because its Count sets the page count just below. The
        ' package CaptureType set here later decides where BuildTransportFile takes the image
        ' buffer from.
        Me.mCaptureType = pCaptureType

        'Set Images
        mImages = pScanFileData

        ' # of pages
        mintNumPages = mImages.Count

        ' Initialize
        mdtCaptureDate = Now()
        mstrSourcePath = "scanner"
        mstrPrintStatus = "success"
        mstrImageFilePath = pScanFilePath
        mstrTextFilePath = ""

        ' Save Working Directory Path
        mstrWorkingDir = Utilities.EnsureBackSlash(pWorkingDir)

        ' This constructor adds no CaptureDoc, so Save writes nothing until a document is added
        ' through AddDocument.
        mstrPackageFileName = GenerateFileName()

        'Make a call to the central collection
        mobjPatients = New Patients
        mobjNotifyList = New cNotifyList
        mobjDocList = New CaptureDocList
        mobjFaxRecips = New cFaxRecips
        ResolveGUID()
    End Sub
#End Region

#Region " Patients "
    Public Sub ClearPatientList()
        ' A fresh collection replaces the old one. Holders of the previous PatientList reference
        ' keep the old patients.
        mobjPatients = New Patients
    End Sub
#End Region

#Region " Document Collection "
    ''' <summary>
    ''' Delegates to CaptureDocList.Add with only an ordinal and returns the document the list
    ''' creates; -1 is passed through as the default ordinal.
    ''' </summary>
    Public Function AddDocument(Optional ByVal pOrd As Integer = -1) As CaptureDoc
        AddDocument = mobjDocList.Add(pOrd)
    End Function

    ''' <summary>
    ''' Adds a caller-built document at the given ordinal, or with -1 by default, and returns what
    ''' the list hands back.
    ''' </summary>
    Public Function AddDocument(ByVal pDoc As CaptureDoc, Optional ByVal pOrd As Integer = -1) As CaptureDoc
        AddDocument = mobjDocList.Add(pDoc, pOrd)
    End Function

    ''' <summary>
    ''' Removes first and then raises DocumentRemoved with the same index, so handlers see the list
    ''' without that document. The _n suffixes Save gives to file names follow positions in the list
    ''' at save time.
    ''' </summary>
    Public Sub RemoveDocument(ByVal Index As Integer)
        mobjDocList.Remove(Index)
        RaiseEvent DocumentRemoved(Index)
    End Sub

    Public Function DocumentCount() As Integer
        DocumentCount = mobjDocList.Count
    End Function
#End Region

    'Loads a package file into the instance
    Public Function LoadFile(ByVal pFilePath As String) As Boolean
        ' Returns False without logging when the file is missing. When parsing fails, it logs the
        ' exception together with the path and returns False.
        Dim flgSuccess As Boolean = False

        'Dimension variables
        Dim doc As XmlDocument

        'check for existence
        If Not System.IO.File.Exists(pFilePath) Then
            ' File didn't exist
            Return False
        End If

        ' Attempt to load the XML document
        Try
            doc = New XmlDocument()
            ' With no resolver, the parser does not fetch external DTDs or entities while loading.
            doc.XmlResolver = Nothing
            doc.Load(pFilePath)
        Catch ex As Exception
            Dim fldVals As New LoggerFieldValues
            fldVals.Add("File Path", pFilePath)
            mobjLog.WriteEntry(ex, fldVals)
            Return False
        End Try

        If LoadXMLDoc(doc) Then
            ' got the data
            flgSuccess = True
        Else
            ' Couldn't get the data
        End If

        Return flgSuccess
    End Function

    'Loads an XML string into the package
    Public Function LoadXML(ByVal pXMLString As String) As Boolean
        Dim doc As XmlDocument

        ' Expects a non-null string. An empty string returns False before any field is touched.
        If pXMLString.Length = 0 Then
            Return False
        End If

        ' Attempt to load the XML document
        Try
            doc = New XmlDocument()
            doc.XmlResolver = Nothing
            doc.LoadXml(pXMLString)
        Catch ex As Exception
            ' The only handler in the class that tolerates a missing logger.
            If mobjLog IsNot Nothing Then mobjLog.WriteEntry(ex, Nothing)
            Return False
        End Try

        Return LoadXMLDoc(doc)
    End Function

    'Make the package file
    Public Sub Save()
        ' Writes one transport file per document, in list order; an empty list writes nothing.
        ' Each existing file is deleted and rewritten. The BuildTransportFile result is not
        ' examined, so problems show up only as log entries or as exceptions propagating from
        ' here.
        Dim intRec As Integer = 0
        'Loop thru and build a transport file for each document
        For intRec = 0 To mobjDocList.Count - 1
            ' Save XML Transport Document
            BuildTransportFile(intRec)
        Next intRec
    End Sub

    ''' <summary>
    ''' Decodes the chosen Base64 buffer left by LoadXMLDoc and writes the bytes to pTargetPath,
    ''' replacing any existing file. Malformed Base64 or an I/O failure is logged with the target
    ''' path and not rethrown.
    ''' </summary>
    Public Sub ExtractImageFile(ByVal pTargetPath As String, ByVal pFileType As skFileTypes)
        Dim strImageBuffer As String
        Select Case pFileType
            Case skFileTypes.ImageFile
                strImageBuffer = mstrImageFileBuffer
            Case skFileTypes.TextFile
                strImageBuffer = mstrTextFileBuffer
            ' Any value other than the two members exits without creating a file.
            Case Else
                Exit Sub
        End Select

        Try
            Dim binaryData() As Byte
            binaryData = System.Convert.FromBase64String(strImageBuffer)
            Using fs As New System.IO.FileStream(pTargetPath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                fs.Write(binaryData, 0, binaryData.Length)
                fs.Close()
            End Using
        Catch ex As Exception
            Dim fldVals As New LoggerFieldValues
            fldVals.Add("File Path", pTargetPath)
            mobjLog.WriteEntry(ex, fldVals)
        End Try
    End Sub

    ''' <summary>
    ''' Same decoding as ExtractImageFile but for the image buffer only, and without a handler, so
    ''' malformed Base64 raises FormatException to the caller.
    ''' </summary>
    Public Function ExtractImageBytes() As Byte()
        Return System.Convert.FromBase64String(mstrImageFileBuffer)
    End Function

#Region " Private Procedures "
    ''' <summary>
    ''' Copies the XML into this instance. Scalar fields are overwritten unconditionally, except
    ''' dates, which change only when the text parses, and TranGUID, which changes only when
    ''' non-empty. Documents, fax recipients and notify recipients are appended to the existing
    ''' lists, so loading twice doubles them. Any exception is logged and turned into False, and
    ''' fields assigned before the failure keep their new values.
    ''' </summary>
    Private Function LoadXMLDoc(ByRef pDoc As XmlDocument) As Boolean

        Try
            ' Initialize
            Dim xNodes As XmlNodeList
            Dim xNode As XmlNode
            Dim intPatCount As Integer = 0
            Dim strTemp As String = ""
            'patient
            Dim pat As Patient
            Dim strNotifyRecipID As String = ""
            Dim strNotifyRecipName As String = ""
            Dim strNotifyRecipType As String = ""
            'custom fields
            Dim cfield As cCustomField
            Dim xNodes1 As XmlNodeList
            Dim xNode1 As XmlNode
            ' Fax Recips
            Dim intFaxRecipDialID As Integer = 0
            Dim strFaxRecipGroupName As String = ""
            Dim strFaxRecipPhoneNum As String = ""
            Dim strFaxRecipName As String = ""
            'Document
            Dim captureType As skCaptureTypes
            Dim captureDate As DateTime
            Dim numPages As Integer = 0
            Dim groupFilepath As String = ""
            Dim sourcePath As String = ""
            Dim imageFilePath As String = ""
            Dim textFilePath As String = ""
            Dim printStatus As String = ""
            'Global
            ' Header Values
            mstrPayloadSource = Utilities.GetElementValue(pDoc, PATH_PAYLOADSOURCE) & ""
            mstrPayloadType = Utilities.GetElementValue(pDoc, PATH_PAYLOADTYPE) & ""
            mstrSourceVersion = Utilities.GetElementValue(pDoc, PATH_SOURCEVERSION) & ""
            strTemp = Utilities.GetElementValue(pDoc, PATH_PAYLOADdATE) & ""
            ' Dates are parsed with IsDate and CDate under the current culture, matching
            ' BuildTransportFile, which writes them with DateTime.ToString. A file therefore reads
            ' back reliably under the same date format it was written with.
            If IsDate(strTemp) Then mdtPayloadDate = CDate(strTemp)
            'Photos
            mstrPhotoPatientID = Utilities.GetElementValue(pDoc, PATH_PHOTOPATIENTID) & ""
            strTemp = Utilities.GetElementValue(pDoc, PATH_PHOTOVISITID) & ""
            mintPhotoVisitID = Utilities.StringToInt(strTemp)
            strTemp = Utilities.GetElementValue(pDoc, PATH_PHOTOHL7VISITID) & ""
            mintPhotoHL7VisitID = Utilities.StringToInt(strTemp)
            mstrPhotoPatFirstName = Utilities.GetElementValue(pDoc, PATH_PHOTOPATFIRSTNAME) & ""
            mstrPhotoPatLastName = Utilities.GetElementValue(pDoc, PATH_PHOTOPATLASTNAME) & ""
            mstrPhotoMimeType = Utilities.GetElementValue(pDoc, PATH_PHOTOMIMETYPE) & ""
            mstrPhotoAccountNumber = Utilities.GetElementValue(pDoc, PATH_PHOTOACCOUNTNUMBER) & ""
            mstrPhotoMRN = Utilities.GetElementValue(pDoc, PATH_PHOTOMRN) & ""
            strTemp = Utilities.GetElementValue(pDoc, PATH_PHOTOADMITDATE) & ""
            If IsDate(strTemp) Then
                mdtPhotoAdmitDate = CDate(strTemp)
            End If
            'CaptureType
            strTemp = Utilities.GetElementValue(pDoc, PATH_CAPTURETYPE)
            ' The integer is assigned directly to the enum, which Option Strict Off permits. A
            ' number outside the defined members is stored without an error.
            mCaptureType = Utilities.StringToInt(strTemp)
            'CaptureID
            mstrCaptureID = Utilities.GetElementValue(pDoc, PATH_CAPTUREID)
            'TrackNo
            strTemp = Utilities.GetElementValue(pDoc, PATH_TRACKNO)
            mintTrackNo = Utilities.StringToInt(strTemp)
            mstrRHAID = Utilities.GetElementValue(pDoc, PATH_RHAID) & ""
            mstrRHAName = Utilities.GetElementValue(pDoc, PATH_RHANAME) & ""
            strTemp = Utilities.GetElementValue(pDoc, PATH_CAPTUREDATE) & ""
            If IsDate(strTemp) Then mdtCaptureDate = CDate(strTemp)
            strTemp = Utilities.GetElementValue(pDoc, PATH_NUMPAGES)
            mintNumPages = Utilities.StringToInt(strTemp)
            mstrTranType = Utilities.GetElementValue(pDoc, PATH_TRANTYPE) & ""
            strTemp = Utilities.GetElementValue(pDoc, PATH_TRANGUID) & ""
            ' Empty text leaves the existing GUID in place, so a file without one keeps the GUID
            ' this object already had.
            If strTemp.Length > 0 Then mstrTranGUID = strTemp
            'ServerID
            strTemp = Utilities.GetElementValue(pDoc, PATH_SERVERID)
            mintServerID = Utilities.StringToInt(strTemp)
            mstrServerName = Utilities.GetElementValue(pDoc, PATH_SERVERNAME) & ""
            'MachineName
            mstrMachineName = Utilities.GetElementValue(pDoc, PATH_MACHINENAME) & ""
            'TeamID
            mstrTeamID = Utilities.GetElementValue(pDoc, PATH_TEAMID) & ""
            'UploadDir
            mstrUploadDir = Utilities.GetElementValue(pDoc, PATH_UPLOADDIR) & ""
            'SourcePath
            mstrSourcePath = Utilities.GetElementValue(pDoc, PATH_SOURCEPATH) & ""
            'Comments
            mstrComments = Utilities.GetElementValue(pDoc, PATH_COMMENTS) & ""
            'NotifyMessage
            mstrNotifyMessage = Utilities.GetElementValue(pDoc, PATH_NOTIFYMESSAGE) & ""
            'PrintStatus
            mstrPrintStatus = Utilities.GetElementValue(pDoc, PATH_PRINTSTATUS) & ""
            'UploadFlag
            strTemp = Utilities.GetElementValue(pDoc, PATH_UPLOADFLAG)
            mflgUploaded = Utilities.StringToBool(strTemp)
            'ImageFilePath
            mstrImageFilePath = Utilities.GetElementValue(pDoc, PATH_IMAGEFILEPATH) & ""
            'ImageFileBuffer
            mstrImageFileBuffer = Utilities.GetElementValue(pDoc, PATH_IMAGEFILEBUFFER) & ""
            'TestFilePath
            mstrTextFilePath = Utilities.GetElementValue(pDoc, PATH_TEXTFILEPATH) & ""
            'TextFileBuffer
            mstrTextFileBuffer = Utilities.GetElementValue(pDoc, PATH_TEXTFILEBUFFER) & ""
            'PackageFileName
            mstrPackageFileName = Utilities.GetElementValue(pDoc, PATH_PACKAGEFILENAME) & ""
            'DocumentOrdPos
            strTemp = Utilities.GetElementValue(pDoc, PATH_DOCORDPOS)
            mintDocOrdPos = Utilities.StringToInt(strTemp)

            ' Needed because the DocumentList setter accepts Nothing.
            If mobjDocList Is Nothing Then
                mobjDocList = New CaptureDocList()
            End If
            'Save xml document nodes
            xNodes = pDoc.SelectNodes(PATH_DOCUMENT)
            For Each xNode In xNodes
                'Read
                groupFilepath = Utilities.GetNodeValue(xNode, 0)
                strTemp = Utilities.GetNodeValue(xNode, 1)
                captureType = Utilities.StringToInt(strTemp)
                strTemp = Utilities.GetNodeValue(xNode, 2)
                ' captureDate keeps its previous value when the text is not a valid date. If one
                ' document has date D and the next has an invalid date, the second also receives
                ' D; the first document falls back to DateTime's default.
                If Utilities.ValidDate(strTemp) Then captureDate = strTemp
                numPages = Utilities.StringToInt(Utilities.GetNodeValue(xNode, 3))
                sourcePath = Utilities.GetNodeValue(xNode, 4)
                imageFilePath = Utilities.GetNodeValue(xNode, 5)
                textFilePath = Utilities.GetNodeValue(xNode, 6)
                printStatus = Utilities.GetNodeValue(xNode, 7)
                'Add
                mobjDocList.Add(captureType, captureDate, numPages, sourcePath, imageFilePath, textFilePath, printStatus, "", "", -1)
            Next
            'FaxRecips
            strTemp = Utilities.GetElementValue(pDoc, PATH_FORWARDASFAX)
            mflgForwardAsFax = Utilities.StringToBool(strTemp)
            'FaxDestCode
            strTemp = Utilities.GetElementValue(pDoc, PATH_FAXDESTCODE)
            mintFaxDestCode = Utilities.StringToInt(strTemp)
            'FaxNumber
            mstrFaxNumber = Utilities.GetElementValue(pDoc, PATH_FAXNUMBER) & ""
            'IncludeCover
            strTemp = Utilities.GetElementValue(pDoc, PATH_INCLUDECOVER)
            mflgIncludeCover = Utilities.StringToBool(strTemp)
            'FaxSubject
            mstrFaxSubject = Utilities.GetElementValue(pDoc, PATH_FAXSUBJECT) & ""
            'FaxTo
            mstrFaxTo = Utilities.GetElementValue(pDoc, PATH_FAXTO) & ""
            'FaxToLocation
            mstrFaxToLocation = Utilities.GetElementValue(pDoc, PATH_FAXTOLOCATION) & ""
            'FaxFrom
            mstrFaxFrom = Utilities.GetElementValue(pDoc, PATH_FAXFROM) & ""
            'FaxCompnay
            mstrFaxCompany = Utilities.GetElementValue(pDoc, PATH_FAXCOMPANY) & ""
            'FaxDate
            strTemp = Utilities.GetElementValue(pDoc, PATH_FAXDATE) & ""
            If IsDate(strTemp) Then mdtFaxDate = CDate(strTemp)
            'FaxMessage
            mstrFaxMessage = Utilities.GetElementValue(pDoc, PATH_FAXMESSAGE) & ""
            'FaxPages
            mstrFaxPages = Utilities.GetElementValue(pDoc, PATH_FAXPAGES) & ""
            ' Fax Recipients
            If mobjFaxRecips Is Nothing Then
                mobjFaxRecips = New cFaxRecips
            End If
            'Save Doc Recip Nodes
            xNodes = pDoc.SelectNodes(PATH_FAXRECIP)
            ' Indices follow the writer's order inside FaxRecip: DialID 0, GroupName 1, PhoneNum
            ' 2, RecipName 3.
            For Each xNode In xNodes
                strTemp = Utilities.GetNodeValue(xNode, 0)
                intFaxRecipDialID = Utilities.StringToInt(strTemp)
                strFaxRecipGroupName = Utilities.GetNodeValue(xNode, 1)
                strFaxRecipPhoneNum = Utilities.GetNodeValue(xNode, 2)
                strFaxRecipName = Utilities.GetNodeValue(xNode, 3)
                mobjFaxRecips.Add(intFaxRecipDialID, strFaxRecipGroupName, strFaxRecipPhoneNum, strFaxRecipName)
            Next
            ''''''''''''''''''''''''''''''''''''''''''''''
            'Patients
            ''''''''''''''''''''''''''''''''''''''''''''''
            If mobjPatients Is Nothing Then
                ' The collection is created here only when it is missing.
                mobjPatients = New Patients(1)
            End If
            'Save Patient Nodes
            xNodes = pDoc.SelectNodes(PATH_PATIENT)
            ' Patient nodes are matched to existing patients by position. The n-th node updates
            ' the n-th existing patient, and extra nodes add new ones: with two existing patients
            ' and three nodes, both are updated and a third is added. Custom fields already on an
            ' updated patient are kept, and the file's fields are appended to them.
            For Each xNode In xNodes
                intPatCount = intPatCount + 1
                'Check to see if we need to instantiate a patient
                If PatientList.Count < intPatCount Then
                    pat = PatientList.Add()
                Else
                    pat = PatientList.Item(intPatCount - 1)
                End If
                ' Backwards compatibility
                Try
                    ' When PayloadSource starts with a digit below 8, children 0 and 1 are also
                    ' copied into the deprecated RefID properties, and then read again below as
                    ' the two visit IDs. The empty handler keeps a failure here from stopping the
                    ' rest of the patient load.
                    If PreRP8Version Then
                        'RefID1 & RefID2
                        pat.RefID1_Deprecated = Utilities.GetNodeValue(xNode, 0)
                        pat.RefID2_Deprecated = Utilities.GetNodeValue(xNode, 1)
                    End If
                Catch ex As Exception

                End Try
                'HL7_VisitID
                strTemp = Utilities.GetNodeValue(xNode, 0)
                ' Indices follow the writer's Patient order: HL7_VisitID 0, VisitID 1, LastName 2,
                ' FirstName 3, AccountNumber 4, MRN 5, DOB 6, Payer 7, InsuranceID 8, Comments 9,
                ' AdmitDate 10, PageRange 11, ExportFlag 12.
                pat.HL7_VisitID = Utilities.StringToInt(strTemp)
                'VisitID
                strTemp = Utilities.GetNodeValue(xNode, 1)
                pat.VisitID = Utilities.StringToInt(strTemp)
                'LastName
                pat.LastName = Utilities.GetNodeValue(xNode, 2)
                'FirstName
                pat.FirstName = Utilities.GetNodeValue(xNode, 3)
                'AccountNumber
                pat.AccountNumber = Utilities.GetNodeValue(xNode, 4)
                'MRN
                pat.MRN = Utilities.GetNodeValue(xNode, 5)
                'DOB
                strTemp = Utilities.GetNodeValue(xNode, 6)
                If IsDate(strTemp) Then pat.DOB = CDate(strTemp)
                'Payer
                pat.Payer = Utilities.GetNodeValue(xNode, 7)
                'InsuranceID
                pat.InsuranceID = Utilities.GetNodeValue(xNode, 8)
                'Comments
                pat.Comments = Utilities.GetNodeValue(xNode, 9)
                'AdmitDate
                strTemp = Utilities.GetNodeValue(xNode, 10)
                If IsDate(strTemp) Then pat.AdmitDate = CDate(strTemp)
                pat.PageRange = Utilities.GetNodeValue(xNode, 11)
                strTemp = Utilities.GetNodeValue(xNode, 12)
                ' A missing or empty ExportFlag explicitly means the patient is not exported. Only
                ' non-empty text goes to StringToBool.
                If strTemp.Length = 0 Then
                    pat.IsToBeExported = False
                Else
                    pat.IsToBeExported = Utilities.StringToBool(strTemp)
                End If
                '################
                ' CustomFields 
                '##################
                xNodes1 = xNode.SelectNodes(PATH_CUSTOMFIELD)
                For Each xNode1 In xNodes1
                    cfield = pat.CustomFields.Add
                    ' Field order inside CustomField is FieldID 0, FieldType 1, FieldName 2,
                    ' DefaultValue 3, Required 4, ActualValue 5. CInt throws on a non-numeric
                    ' FieldID, and the outer handler turns that into a False return, with earlier
                    ' patients already filled.
                    cfield.FieldID = CInt(Utilities.GetNodeValue(xNode1, 0))
                    cfield.FieldType = Utilities.GetNodeValue(xNode1, 1)
                    cfield.FieldName = Utilities.GetNodeValue(xNode1, 2)
                    cfield.DefaultValue = Utilities.GetNodeValue(xNode1, 3)
                    strTemp = Utilities.GetNodeValue(xNode1, 4)
                    cfield.Required = Utilities.StringToBool(strTemp)
                    cfield.ActualValue = Utilities.GetNodeValue(xNode1, 5)
                Next
            Next
            '###################################################################
            ' Notification List
            '####################################################################
            If mobjNotifyList Is Nothing Then
                ' Recreated only if NotificationList was set to Nothing; otherwise recipients are
                ' appended. The loop below reads RecipientID 0, RecipientName 1, RecipientType 2.
                mobjNotifyList = New cNotifyList
            End If
            'Save Notify Recip Nodes
            xNodes = pDoc.SelectNodes(PATH_NOTIFYRECIP)
            For Each xNode In xNodes
                strNotifyRecipID = Utilities.GetNodeValue(xNode, 0)
                strNotifyRecipName = Utilities.GetNodeValue(xNode, 1)
                strNotifyRecipType = Utilities.GetNodeValue(xNode, 2)
                mobjNotifyList.Add(strNotifyRecipID, strNotifyRecipName, strNotifyRecipType)
            Next

            Return True

        Catch ex As Exception
            ' Logs without extra field values and reports failure to LoadFile or LoadXML.
            mobjLog.WriteEntry(ex, Nothing)
            Return False
        End Try
    End Function

    'generates a time-stamped file name
    Private Function GenerateFileName() As String
        ' Initialize
        Dim dtNow As DateTime
        Dim intRand As Integer
        ' Get a timestamp
        dtNow = Now()

        ' Get a random number
        Randomize()
        ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 9999 * Rnd + 1 lies in
        ' [1, 10000) and Int gives 1 to 9999. For Rnd = 0.5: 4999.5 + 1 = 5000.5, and Int gives
        ' 5000.
        intRand = CInt(Int(9999 * Rnd() + 1))

        ' A fourteen-digit local timestamp, a hyphen and the random number. Two names made within
        ' the same second differ only in the random part. Assigning CaptureID here keeps it equal
        ' to the file name's stem.
        mstrCaptureID = Format(dtNow, "yyyyMMddHHmmss") & "-" & intRand.ToString

        Return mstrCaptureID & ".xml"
    End Function

#End Region

    ''' <summary>
    ''' Writes the transport file for the document at pDocOrdPos. Every file repeats the header, the
    ''' photo and tracking fields, and the full DocumentList. Each file takes CaptureType,
    ''' CaptureDate, NumPages, SourcePath, PrintStatus and both embedded buffers from its own
    ''' document. The fax, patient and notification sections appear only in document 0's file.
    ''' </summary>
    Private Function BuildTransportFile(ByVal pDocOrdPos As Integer) As Boolean

        'Local Vars
        Dim intRec As Integer = 0
        Dim intFaxRecip As Integer = 0
        Dim intCustomField As Integer = 0
        Dim pat As Patient
        Dim imgData() As Byte   'image data
        Dim strPackageFilePath As String = ""   'xml file path
        Dim strPackageFileName As String = ""   'xml file name
        Dim xmlTrans As XmlTextWriter
        Dim pats As Patients
        Dim cust As cCustomField
        Dim objNotifyRecipient As cNotifyRecip
        Dim objFaxRecipient As cFaxRecip
        Dim transDoc As CaptureDoc
        Dim strImageFilePath As String = ""
        Dim strTextFilePath As String = ""
        Dim capType As Integer = 0

        '* * * * * * Setup file name based on ordinal position of doc  * * * * * * * * * * * * * * * * *
        If (pDocOrdPos = 0) Then
            ' Based on doc ordinal position
            strPackageFilePath = PackageFilePath
            ' Document 0 uses the base package path and name unchanged.
            strPackageFileName = PackageFileName
            '-----------------------------------------------------
        Else
            ' Based on doc ordinal position
            strPackageFilePath = PackageFilePath.Substring(0, PackageFilePath.Length - 4) & "_" & pDocOrdPos.ToString & ".xml"
            ' Both names drop their last four characters, taken to be ".xml", and append _n. With
            ' base path C:\work\A.xml and position 2, the path becomes C:\work\A_2.xml and the
            ' name A_2.xml. Reading PackageFilePath first generates the name when needed. Names
            ' shorter than four characters make Substring throw.
            strPackageFileName = PackageFileName.Substring(0, PackageFileName.Length - 4) & "_" & pDocOrdPos.ToString & ".xml"
        End If

        'Set document package name
        mobjDocList.Item(pDocOrdPos).PackageFileName = strPackageFileName
        ' Storing the output name and path on the document lets callers locate each document's
        ' file after Save.
        mobjDocList.Item(pDocOrdPos).PackageFilePath = strPackageFilePath

        ' Any old file is removed first. A failed delete is only logged; the XmlTextWriter
        ' constructor below, which is outside any handler, then raises its own error if it cannot
        ' open the file.
        Try
            ' Make sure file exists
            If System.IO.File.Exists(strPackageFilePath) Then
                ' Delete it
                System.IO.File.Delete(strPackageFilePath)
            End If
        Catch ex As Exception
            Dim fldVals As New LoggerFieldValues
            fldVals.Add("File Path", strPackageFilePath)
            fldVals.Add("Action", "Delete")
            mobjLog.WriteEntry(ex, fldVals)
        End Try

        ' Create new XML Document
        xmlTrans = New XmlTextWriter(strPackageFilePath, System.Text.Encoding.UTF8)
        ' The Finally closes the writer on every path. Errors during writing are not caught here
        ' and propagate through Save, leaving a partly written file.
        Try

            'XML header information
            xmlTrans.WriteStartDocument(True)
            ' WriteStartDocument(True) marks the declaration standalone. The newline whitespace
            ' written throughout affects only the layout of the file.
            xmlTrans.WriteWhitespace(vbNewLine)

            '####################################################################
            'Main XML Transport Document
            '####################################################################
            'Root Element
            xmlTrans.WriteStartElement(ELEMENT_PAYLOAD)
            xmlTrans.WriteWhitespace(vbNewLine)

            '******************************************************************
            ' Transport Header
            '******************************************************************
            'Payload Source
            xmlTrans.WriteElementString(ELEMENT_PAYLOADSOURCE, mstrPayloadSource)
            xmlTrans.WriteWhitespace(vbNewLine)

            'Payload Type
            xmlTrans.WriteElementString(ELEMENT_PAYLOADTYPE, mstrPayloadType)
            xmlTrans.WriteWhitespace(vbNewLine)

            'Source Version
            xmlTrans.WriteElementString(ELEMENT_SOURCEVERSION, Application.ProductVersion.ToString)
            ' The running application's version is written here, not the SourceVersion property.
            xmlTrans.WriteWhitespace(vbNewLine)

            'PayloadDate
            If mdtPayloadDate.Year < 2000 Then
                ' Guards against an unset or very old PayloadDate by writing the current time
                ' instead.
                xmlTrans.WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
            Else
                xmlTrans.WriteElementString(ELEMENT_PAYLOADDATE, mdtPayloadDate.ToString)
            End If
            xmlTrans.WriteWhitespace(vbNewLine)

            '******************************************************************
            ' XML Transport XxML Document
            '******************************************************************

            'Element saveDoc
            xmlTrans.WriteStartElement(ELEMENT_SKATEITEM)
            xmlTrans.WriteWhitespace(vbNewLine)

            'PatientId
            xmlTrans.WriteElementString(ELEMENT_PHOTOPATIENTID, mstrPhotoPatientID)
            ' The photo fields are written for every capture type, not only for Photo packages, so
            ' LoadXMLDoc always finds them.
            xmlTrans.WriteWhitespace(vbNewLine)
            'VisitID
            xmlTrans.WriteElementString(ELEMENT_PHOTOVISITID, mintPhotoVisitID.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)
            'HL7_VisitID
            xmlTrans.WriteElementString(ELEMENT_PHOTOHL7VISITID, mintPhotoHL7VisitID.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)
            'PatFirstName
            xmlTrans.WriteElementString(ELEMENT_PHOTOPATFIRSTNAME, mstrPhotoPatFirstName)
            xmlTrans.WriteWhitespace(vbNewLine)
            'PatLastName
            xmlTrans.WriteElementString(ELEMENT_PHOTOPATLASTNAME, mstrPhotoPatLastName)
            xmlTrans.WriteWhitespace(vbNewLine)
            'PhotoMimeType
            xmlTrans.WriteElementString(ELEMENT_PHOTOMIMETYPE, mstrPhotoMimeType)
            xmlTrans.WriteWhitespace(vbNewLine)
            'AccountNumber
            xmlTrans.WriteElementString(ELEMENT_PHOTOACCOUNTNUMBER, mstrPhotoAccountNumber)
            xmlTrans.WriteWhitespace(vbNewLine)
            'MRN
            xmlTrans.WriteElementString(ELEMENT_PHOTOMRN, mstrPhotoMRN)
            xmlTrans.WriteWhitespace(vbNewLine)
            'AdmitDate
            xmlTrans.WriteElementString(ELEMENT_PHOTOADMITDATE, mdtPhotoAdmitDate.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)

            '********************************************************
            ' TRANTYPE Nodes
            '********************************************************
            'Capture type
            capType = CInt(mobjDocList.Item(pDocOrdPos).CaptureType)
            ' The document's own capture type, written as its integer value. The package
            ' CaptureType is used only further down, to choose the image buffer source.
            xmlTrans.WriteElementString(ELEMENT_CAPTURETYPE, capType.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)
            'CaptureID
            xmlTrans.WriteElementString(ELEMENT_CAPTUREID, mstrCaptureID)
            xmlTrans.WriteWhitespace(vbNewLine)
            'TrackNo
            xmlTrans.WriteElementString(ELEMENT_TRACKNO, Me.TrackNo.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)
            'RHA ID
            xmlTrans.WriteElementString(ELEMENT_RHAID, RHAID)
            xmlTrans.WriteWhitespace(vbNewLine)
            'RHA Name
            xmlTrans.WriteElementString(ELEMENT_RHANAME, RHAName)
            xmlTrans.WriteWhitespace(vbNewLine)


            'CaptureDate
            xmlTrans.WriteElementString(ELEMENT_CAPTUREDATE, mobjDocList.Item(pDocOrdPos).CaptureDate.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)
            '
            'NumPages
            xmlTrans.WriteElementString(ELEMENT_NUMPAGES, mobjDocList.Item(pDocOrdPos).NumPages.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)
            'TranType
            xmlTrans.WriteElementString(ELEMENT_TRANTYPE, Me.TranType)
            xmlTrans.WriteWhitespace(vbNewLine)
            'TranGUID
            xmlTrans.WriteElementString(ELEMENT_TRANGUID, Me.TranGUID)
            xmlTrans.WriteWhitespace(vbNewLine)
            'ServerID
            xmlTrans.WriteElementString(ELEMENT_SERVERID, ServerID.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)
            'ServerName
            xmlTrans.WriteElementString(ELEMENT_SERVERNAME, ServerName)
            xmlTrans.WriteWhitespace(vbNewLine)
            'MachineName
            xmlTrans.WriteElementString(ELEMENT_MACHINENAME, MachineName)
            xmlTrans.WriteWhitespace(vbNewLine)
            'TeamID
            xmlTrans.WriteElementString(ELEMENT_TEAMID, TeamID)
            xmlTrans.WriteWhitespace(vbNewLine)
            'UploadDir
            xmlTrans.WriteElementString(ELEMENT_UPLOADDIR, UploadDir)
            xmlTrans.WriteWhitespace(vbNewLine)
            'Source Path
            xmlTrans.WriteElementString(ELEMENT_SOURCEPATH, mobjDocList.Item(pDocOrdPos).SourcePath)
            xmlTrans.WriteWhitespace(vbNewLine)
            ' Comments
            If pDocOrdPos = 0 Then
                ' Comments, NotifyMessage and the fax fields below are written only into document
                ' 0's file. Loading a _n file therefore reads them as whatever GetElementValue
                ' returns for a missing element.
                xmlTrans.WriteElementString(ELEMENT_COMMENTS, Me.Comments)
                xmlTrans.WriteWhitespace(vbNewLine)
            End If
            'NotifyMessage
            If pDocOrdPos = 0 Then
                xmlTrans.WriteElementString(ELEMENT_NOTIFYMESSAGE, Me.NotificationMessage)
                xmlTrans.WriteWhitespace(vbNewLine)
            End If
            'Fax forwarding information
            If pDocOrdPos = 0 Then
                ' The fax fields are written back to back without newlines. LoadXMLDoc reads each
                ' one by absolute path, so their order here does not affect loading. Booleans are
                ' written as "True" or "False".
                xmlTrans.WriteElementString(ELEMENT_FORWARDASFAX, Me.ForwardAsFax.ToString)
                xmlTrans.WriteElementString(ELEMENT_FAXDESTCODE, Me.FaxDestCode.ToString)
                xmlTrans.WriteElementString(ELEMENT_FAXNUMBER, Me.FaxNumber)
                xmlTrans.WriteElementString(ELEMENT_INCLUDECOVER, Me.IncludeCover.ToString)
                xmlTrans.WriteElementString(ELEMENT_FAXSUBJECT, Me.FaxSubject)
                xmlTrans.WriteElementString(ELEMENT_FAXTO, Me.FaxTo)
                xmlTrans.WriteElementString(ELEMENT_FAXTOLOCATION, Me.FaxToLocation)
                xmlTrans.WriteElementString(ELEMENT_FAXFROM, Me.FaxFrom)
                xmlTrans.WriteElementString(ELEMENT_FAXCOMPANY, Me.FaxCompany)
                xmlTrans.WriteElementString(ELEMENT_FAXDATE, Me.FaxDate.ToString)
                xmlTrans.WriteElementString(ELEMENT_FAXMESSAGE, Me.FaxMessage)
                xmlTrans.WriteElementString(ELEMENT_FAXPAGES, Me.FaxPages)
                xmlTrans.WriteWhitespace(vbNewLine)
            End If


            ' Save the recip nodes 
            If pDocOrdPos = 0 Then
                ' The FaxRecips container is always written for document 0, even when empty. Each
                ' child's element order matches the positional indices LoadXMLDoc reads.
                xmlTrans.WriteStartElement(ELEMENT_FAXRECIPS)
                xmlTrans.WriteWhitespace(vbNewLine)

                If Me.mobjFaxRecips.Count > 0 Then
                    For intFaxRecip = 0 To Me.mobjFaxRecips.Count - 1
                        objFaxRecipient = mobjFaxRecips.Item(intFaxRecip)
                        xmlTrans.WriteStartElement(ELEMENT_FAXRECIP)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        xmlTrans.WriteElementString(ELEMENT_FAXRECIPDIALID, objFaxRecipient.DialID.ToString)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        xmlTrans.WriteElementString(ELEMENT_FAXRECIPGROUPNAME, objFaxRecipient.GroupName)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        xmlTrans.WriteElementString(ELEMENT_FAXRECIPPHONENUM, objFaxRecipient.PhoneNumber)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        xmlTrans.WriteElementString(ELEMENT_FAXRECIPNAME, objFaxRecipient.RecipientName)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        xmlTrans.WriteEndElement()
                        xmlTrans.WriteWhitespace(vbNewLine)
                    Next
                End If
                xmlTrans.WriteEndElement()
                xmlTrans.WriteWhitespace(vbNewLine)
            End If

            'Package File Path
            xmlTrans.WriteElementString(ELEMENT_PACKAGEFILENAME, strPackageFileName)
            xmlTrans.WriteWhitespace(vbNewLine)
            'DocOrdPos
            xmlTrans.WriteElementString(ELEMENT_DOCORDPOS, pDocOrdPos.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)
            ' Document List 
            xmlTrans.WriteStartElement(ELEMENT_DOCLIST)
            xmlTrans.WriteWhitespace(vbNewLine)

            ' Every file lists all documents in list order, not just its own. LoadXMLDoc can
            ' therefore rebuild the whole document list from any single file.
            For intRec = 0 To mobjDocList.Count - 1
                transDoc = mobjDocList.Item(intRec)
                xmlTrans.WriteStartElement(ELEMENT_DOCUMENT)
                xmlTrans.WriteWhitespace(vbNewLine)
                'Group FilePath
                xmlTrans.WriteElementString(ELEMENT_GROUPFILEPATH, transDoc.GroupFilePath)
                xmlTrans.WriteWhitespace(vbNewLine)
                'CaptureType
                xmlTrans.WriteElementString(ELEMENT_CAPTURETYPE, CStr(CInt(transDoc.CaptureType)))
                xmlTrans.WriteWhitespace(vbNewLine)
                'CaptureDate
                xmlTrans.WriteElementString(ELEMENT_CAPTUREDATE, transDoc.CaptureDate.ToString)
                xmlTrans.WriteWhitespace(vbNewLine)
                'NumPages
                xmlTrans.WriteElementString(ELEMENT_NUMPAGES, transDoc.NumPages.ToString)
                xmlTrans.WriteWhitespace(vbNewLine)
                'SourcePath
                xmlTrans.WriteElementString(ELEMENT_SOURCEPATH, transDoc.SourcePath)
                xmlTrans.WriteWhitespace(vbNewLine)
                'ImageFilePath
                xmlTrans.WriteElementString(ELEMENT_IMAGEFILEPATH, transDoc.ImageFilePath)
                xmlTrans.WriteWhitespace(vbNewLine)
                'TextFilePath
                xmlTrans.WriteElementString(ELEMENT_TEXTFILEPATH, transDoc.TextFilePath)
                xmlTrans.WriteWhitespace(vbNewLine)
                'PrintStatus
                xmlTrans.WriteElementString(ELEMENT_PRINTSTATUS, transDoc.PrintStatus)
                xmlTrans.WriteWhitespace(vbNewLine)

                xmlTrans.WriteEndElement()
            Next

            xmlTrans.WriteEndElement()
            xmlTrans.WriteWhitespace(vbNewLine)

            'PrintStatus
            xmlTrans.WriteElementString(ELEMENT_PRINTSTATUS, mobjDocList.Item(pDocOrdPos).PrintStatus)
            xmlTrans.WriteWhitespace(vbNewLine)
            'UploadFlag
            xmlTrans.WriteElementString(ELEMENT_UPLOADFLAG, Me.Uploaded.ToString)
            xmlTrans.WriteWhitespace(vbNewLine)

            '********************************************************
            ' Save Patients
            '********************************************************
            If ((pDocOrdPos = 0)) Then
                'only please one batch on a fax as it can only have one cover page
                'Re-capture collection into local var
                pats = PatientList

                ' The Patients container is written even when the collection is empty, giving a
                ' document 0 file a consistent shape.
                xmlTrans.WriteStartElement(ELEMENT_PATIENTS)
                xmlTrans.WriteWhitespace(vbNewLine)
                If pats.Count > 0 Then
                    For intRec = 0 To pats.Count - 1
                        'Re-capture object into temp var
                        pat = pats.Item(intRec)
                        xmlTrans.WriteStartElement(ELEMENT_PATIENT)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'HL7_VisitID
                        xmlTrans.WriteElementString(ELEMENT_HL7VISITID, pat.HL7_VisitID.ToString)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'VisitID
                        xmlTrans.WriteElementString(ELEMENT_VISITID, pat.VisitID.ToString)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'LastName
                        xmlTrans.WriteElementString(ELEMENT_LASTNAME, pat.LastName)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'FirstName
                        xmlTrans.WriteElementString(ELEMENT_FIRSTNAME, pat.FirstName)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'AccountNumber
                        xmlTrans.WriteElementString(ELEMENT_ACCOUNTNUMBER, pat.AccountNumber)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'MRN
                        xmlTrans.WriteElementString(ELEMENT_MRN, pat.MRN)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'DOB
                        xmlTrans.WriteElementString(ELEMENT_DOB, pat.DOB.ToShortDateString)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'Payer
                        xmlTrans.WriteElementString(ELEMENT_PAYER, pat.Payer)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'InsuranceID
                        xmlTrans.WriteElementString(ELEMENT_INSURANCEID, pat.InsuranceID)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'Comments
                        xmlTrans.WriteElementString(ELEMENT_COMMENTS, pat.Comments)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'AdmitDate
                        xmlTrans.WriteElementString(ELEMENT_ADMITDATE, pat.AdmitDate.ToShortDateString)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'Page Range
                        xmlTrans.WriteElementString(ELEMENT_PAGERANGE, pat.PageRange)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        'Export Flag
                        xmlTrans.WriteElementString(ELEMENT_EXPORTFLAG, pat.IsToBeExported.ToString)
                        xmlTrans.WriteWhitespace(vbNewLine)

                        'CustomFields
                        xmlTrans.WriteStartElement(ELEMENT_CUSTOMFIELDS)
                        xmlTrans.WriteWhitespace(vbNewLine)

                        If pat.CustomFields.Count > 0 Then
                            For intCustomField = 0 To pat.CustomFields.Count - 1
                                cust = pat.CustomFields.Item(intCustomField)
                                xmlTrans.WriteStartElement(ELEMENT_CUSTOMFIELD)
                                xmlTrans.WriteWhitespace(vbNewLine)
                                '
                                xmlTrans.WriteElementString(ELEMENT_FIELDID, cust.FieldID.ToString)
                                xmlTrans.WriteWhitespace(vbNewLine)
                                '
                                xmlTrans.WriteElementString(ELEMENT_FIELDTYPE, cust.FieldType)
                                xmlTrans.WriteWhitespace(vbNewLine)
                                '
                                xmlTrans.WriteElementString(ELEMENT_FIELDNAME, cust.FieldName)
                                xmlTrans.WriteWhitespace(vbNewLine)
                                '
                                xmlTrans.WriteElementString(ELEMENT_DEFAULTVALUE, cust.DefaultValue)
                                xmlTrans.WriteWhitespace(vbNewLine)
                                '
                                xmlTrans.WriteElementString(ELEMENT_REQUIRED, cust.Required.ToString)
                                xmlTrans.WriteWhitespace(vbNewLine)
                                '
                                xmlTrans.WriteElementString(ELEMENT_ACTUALVALUE, cust.ActualValue)
                                xmlTrans.WriteWhitespace(vbNewLine)
                                xmlTrans.WriteEndElement()
                                xmlTrans.WriteWhitespace(vbNewLine)
                            Next
                        End If
                        xmlTrans.WriteEndElement()
                        xmlTrans.WriteWhitespace(vbNewLine)
                        ' End New Fields


                        xmlTrans.WriteEndElement()
                        xmlTrans.WriteWhitespace(vbNewLine)
                    Next
                End If
                'Close Patients Node
                xmlTrans.WriteEndElement()
                xmlTrans.WriteWhitespace(vbNewLine)
            End If

            '************************************************************************************
            'Save notification list
            '************************************************************************************
            If pDocOrdPos = 0 Then
                ' The notification list appears only in document 0's file, in the order
                ' RecipientID, RecipientName, RecipientType that the loader reads by position.
                xmlTrans.WriteStartElement(ELEMENT_NOTIFYLIST)
                xmlTrans.WriteWhitespace(vbNewLine)
                If Me.NotificationList.Count > 0 Then
                    For intRec = 0 To Me.NotificationList.Count - 1
                        objNotifyRecipient = Me.NotificationList.Item(intRec)
                        xmlTrans.WriteStartElement(ELEMENT_NOTIFYRECIP)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        xmlTrans.WriteElementString(ELEMENT_NOTIFYRECIPID, objNotifyRecipient.RecipientID)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        xmlTrans.WriteElementString(ELEMENT_NOTIFYRECIPNAME, objNotifyRecipient.RecipientName)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        xmlTrans.WriteElementString(ELEMENT_NOTIFYRECIPTYPE, objNotifyRecipient.RecipientType)
                        xmlTrans.WriteWhitespace(vbNewLine)
                        xmlTrans.WriteEndElement()
                        xmlTrans.WriteWhitespace(vbNewLine)
                    Next
                End If
                xmlTrans.WriteEndElement()
                xmlTrans.WriteWhitespace(vbNewLine)
            End If

            '************************************************************************************
            'Write Image file path and insert binary data from image file
            '************************************************************************************
            strImageFilePath = mobjDocList.Item(pDocOrdPos).ImageFilePath
            'ImageFilePath
            xmlTrans.WriteElementString(ELEMENT_IMAGEFILEPATH, strImageFilePath)
            ' The path written is the document's own image file path, which is also the file
            ' embedded below for non-photo types.
            xmlTrans.WriteWhitespace(vbNewLine)

            ' ImageFileBuffer - send the data from the file
            xmlTrans.WriteStartElement(ELEMENT_IMAGEFILEBUFFER)
            Try
                ' The buffer source is chosen by the package CaptureType, not the document's.
                ' Photo encodes mimgPhoto through Utilities.ImageToByteArray, NETPrint leaves the
                ' element empty, and every other type embeds the document's image file if it
                ' exists, otherwise leaving the element empty. An encoding failure is logged and
                ' the element is still closed, so the XML stays well-formed.
                Select Case CaptureType
                    Case skCaptureTypes.Photo
                        imgData = Utilities.ImageToByteArray(mimgPhoto)
                        xmlTrans.WriteBase64(imgData, 0, imgData.Length)
                    Case skCaptureTypes.NETPrint
                        ' IGNORE THIS PAYLOAD - Package has been converted into a Document.
                    Case Else
                        If System.IO.File.Exists(strImageFilePath) Then
                            imgData = Utilities.GetFileBuffer(strImageFilePath)
                            xmlTrans.WriteBase64(imgData, 0, imgData.Length)
                        End If
                End Select
            Catch ex As Exception
                Dim fldVals As New LoggerFieldValues
                fldVals.Add("File Path", strImageFilePath)
                fldVals.Add("Action", "Encoding image file.")
                mobjLog.WriteEntry(ex, fldVals)
            End Try

            xmlTrans.WriteEndElement()
            xmlTrans.WriteWhitespace(vbNewLine)
            Try
                ' imgData is Nothing when nothing was encoded. Array.Clear then throws, and the
                ' empty handler absorbs it. When a buffer exists, its bytes are zeroed before the
                ' variable is reused for the text file.
                Array.Clear(imgData, 0, imgData.Length)
            Catch ex As Exception

            End Try

            ' The text file follows the same pattern: its path is always written, and its contents
            ' are embedded only when the file exists. A read failure is logged and leaves the
            ' element empty.
            strTextFilePath = mobjDocList.Item(pDocOrdPos).TextFilePath
            xmlTrans.WriteElementString(ELEMENT_TEXTFILEPATH, strTextFilePath)
            xmlTrans.WriteWhitespace(vbNewLine)
            'TextFileBuffer
            xmlTrans.WriteStartElement(ELEMENT_TEXTFILEBUFFER)
            Try
                If System.IO.File.Exists(strTextFilePath) Then
                    imgData = Utilities.GetFileBuffer(strTextFilePath)
                    xmlTrans.WriteBase64(imgData, 0, imgData.Length)
                End If
            Catch ex As Exception
                Dim fldVals As New LoggerFieldValues
                fldVals.Add("File Path", strTextFilePath)
                fldVals.Add("Action", "Encoding text file.")
                mobjLog.WriteEntry(ex, fldVals)
            End Try

            xmlTrans.WriteEndElement()
            xmlTrans.WriteWhitespace(vbNewLine)



            '********************************************************
            ' Close saveDoc element
            '********************************************************
            xmlTrans.WriteEndElement()
            xmlTrans.WriteWhitespace(vbNewLine)

            '********************************************************
            ' Close payload element
            '********************************************************
            xmlTrans.WriteEndElement()
            xmlTrans.WriteWhitespace(vbNewLine)
            ' Closes the document after both SkateItem and Payload have been ended explicitly
            ' above, then flushes the buffered output to disk.
            xmlTrans.WriteEndDocument()

            'finally flush, commit, and close file
            xmlTrans.Flush()
        Finally
            ' Releases the file handle even when writing threw, so the next Save can delete and
            ' recreate the file.
            xmlTrans.Close()
        End Try
    End Function

    ''' <summary>
    ''' Supplies a new GUID string only when TranGUID is empty, so repeated calls never replace an
    ''' existing or loaded value. Every constructor calls it as its final step.
    ''' </summary>
    Private Sub ResolveGUID()
        If Me.mstrTranGUID.Length = 0 Then
            Me.mstrTranGUID = Utilities.GetNewGUIDString()
        End If
    End Sub
End Class
