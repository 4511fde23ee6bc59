Imports System.Drawing

''' <summary>
''' One captured document of a package: a print job read from the printer's group file, a photo,
''' or a document listed in a loaded package. Save writes one transport file per document and
''' records that file's name and path here.
''' </summary>
Public Class CaptureDoc
    'INI File Settings (the group file written for each print job)
    Private Const INISECTION_MAIN As String = "GaltaTec"
    Private Const INISECTION_FILE As String = "Page 1"
    Private Const INIENTRY_SOURCEPATH As String = "Document name"
    Private Const INIENTRY_NUMPAGES As String = "Total number of pages"
    Private Const INIENTRY_PRINTSTATUS As String = "Print status"
    Private Const INIENTRY_IMAGEFILEPATH As String = "FileName"
    Private Const INIENTRY_TEXTFILEPATH As String = "TextFileName"

    Private mCaptureType As SkatePackage.skCaptureTypes = SkatePackage.skCaptureTypes.PDFPrint
    Private mdtCaptureDate As DateTime = Now
    Private mintNumPages As Integer = 0
    Private mstrSourcePath As String = ""
    Private mstrImageFilePath As String = ""
    Private mstrTextFilePath As String = ""
    Private mstrPrintStatus As String = ""
    Private mstrDocumentName As String = ""
    Private mstrDocumentLabel As String = ""
    Private mstrGroupFilePath As String = ""
    Private mstrPackageFileName As String = ""
    Private mstrPackageFilePath As String = ""

    Public Sub New()
        ' Blank document, captured now
    End Sub

    ''' <summary>
    ''' Reads a print job's group file. A file that can't be read leaves the values empty, so the
    ''' job's print status does not show success.
    ''' </summary>
    Public Sub New(ByVal pGroupFilePath As String)
        Dim objIni As New IniReader(pGroupFilePath)

        mstrGroupFilePath = pGroupFilePath
        objIni.Read()
        mstrSourcePath = objIni.GetValue(INISECTION_MAIN, INIENTRY_SOURCEPATH)
        mstrDocumentName = mstrSourcePath
        mintNumPages = Utilities.StringToInt(objIni.GetValue(INISECTION_MAIN, INIENTRY_NUMPAGES))
        mstrPrintStatus = objIni.GetValue(INISECTION_MAIN, INIENTRY_PRINTSTATUS)
        mstrImageFilePath = objIni.GetValue(INISECTION_FILE, INIENTRY_IMAGEFILEPATH)
        mstrTextFilePath = objIni.GetValue(INISECTION_FILE, INIENTRY_TEXTFILEPATH)
    End Sub

    ''' <summary>
    ''' A photo taken by the camera: one page, nothing on disk. The picture itself travels as the
    ''' package's PatientPhoto.
    ''' </summary>
    Public Sub New(ByVal pImage As Image)
        mCaptureType = SkatePackage.skCaptureTypes.Photo
        mintNumPages = 1
        mstrPrintStatus = "success"
        mstrDocumentName = "Photo"
    End Sub

    Public Sub New(ByVal pCaptureType As SkatePackage.skCaptureTypes, ByVal pCaptureDate As DateTime, _
                   ByVal pNumPages As Integer, ByVal pSourcePath As String, ByVal pImageFilePath As String, _
                   ByVal pTextFilePath As String, ByVal pPrintStatus As String, ByVal pDocumentName As String, _
                   ByVal pDocumentLabel As String)
        mCaptureType = pCaptureType
        mdtCaptureDate = pCaptureDate
        mintNumPages = pNumPages
        mstrSourcePath = pSourcePath
        mstrImageFilePath = pImageFilePath
        mstrTextFilePath = pTextFilePath
        mstrPrintStatus = pPrintStatus
        mstrDocumentName = pDocumentName
        mstrDocumentLabel = pDocumentLabel
    End Sub

    Public Property CaptureType() As SkatePackage.skCaptureTypes
        Get
            Return mCaptureType
        End Get
        Set(ByVal Value As SkatePackage.skCaptureTypes)
            mCaptureType = Value
        End Set
    End Property

    Public Property CaptureDate() As DateTime
        Get
            Return mdtCaptureDate
        End Get
        Set(ByVal Value As DateTime)
            mdtCaptureDate = Value
        End Set
    End Property

    Public Property NumPages() As Integer
        Get
            Return mintNumPages
        End Get
        Set(ByVal Value As Integer)
            mintNumPages = Value
        End Set
    End Property

    Public Property SourcePath() As String
        Get
            Return mstrSourcePath
        End Get
        Set(ByVal Value As String)
            mstrSourcePath = Value
        End Set
    End Property

    Public Property ImageFilePath() As String
        Get
            Return mstrImageFilePath
        End Get
        Set(ByVal Value As String)
            mstrImageFilePath = Value
        End Set
    End Property

    Public Property TextFilePath() As String
        Get
            Return mstrTextFilePath
        End Get
        Set(ByVal Value As String)
            mstrTextFilePath = Value
        End Set
    End Property

    Public Property PrintStatus() As String
        Get
            Return mstrPrintStatus
        End Get
        Set(ByVal Value As String)
            mstrPrintStatus = Value
        End Set
    End Property

    Public Property DocumentName() As String
        Get
            Return mstrDocumentName
        End Get
        Set(ByVal Value As String)
            mstrDocumentName = Value
        End Set
    End Property

    ''' <summary>
    ''' The name the user gives the document in the capture dialog; empty until then.
    ''' </summary>
    Public Property DocumentLabel() As String
        Get
            Return mstrDocumentLabel
        End Get
        Set(ByVal Value As String)
            mstrDocumentLabel = Value
        End Set
    End Property

    Public Property GroupFilePath() As String
        Get
            Return mstrGroupFilePath
        End Get
        Set(ByVal Value As String)
            mstrGroupFilePath = Value
        End Set
    End Property

    Public Property PackageFileName() As String
        Get
            Return mstrPackageFileName
        End Get
        Set(ByVal Value As String)
            mstrPackageFileName = Value
        End Set
    End Property

    Public Property PackageFilePath() As String
        Get
            Return mstrPackageFilePath
        End Get
        Set(ByVal Value As String)
            mstrPackageFilePath = Value
        End Set
    End Property

End Class
