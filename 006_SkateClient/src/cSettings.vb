''' <summary>
''' Loads, validates and saves the client's settings, which are kept as attributes on the first
''' "Settings" element of an XML file, and prepares the working folders under the common
''' application-data "skate" folder. The constructor picks the file path, copies a default config if
''' none exists, creates the folders, then calls Open and Read, falling back to SetDefaults if
''' either fails. Read pulls each attribute through GetEntry and clamps out-of-range numbers to
''' fixed values, while Save pushes every field back through SetEntry and writes the whole document.
''' Failures are not thrown but recorded as a negative code in ConfigError.
''' </summary>
Public Class cSettings
    ''' <summary>
    ''' Stored in the file as its integer value; Read turns any number other than 0 or 1 into Color.
    ''' </summary>
    Public Enum skScanColorDepth
        Color = 0
        BlackWhite = 1
    End Enum
    ''' <summary>
    ''' Stored as its integer value; Read turns any number outside 0 to 2 into DuplexDisabled.
    ''' </summary>
    Public Enum skScanDuplexMode
        DuplexDisabled = 0
        DuplexEnabled = 1
        DuplexPrompt = 2
    End Enum
    ''' <summary>
    ''' CaptureMode is held as a plain Integer, and its setter accepts only the 0 to 2 range these
    ''' members cover.
    ''' </summary>
    Public Enum skCaptureMode
        CaptureModeDefault = 0
        CaptureModeTextBW = 1
        CaptureModeWebBW = 2
    End Enum
#Region "Constants"
    ''' <summary>
    ''' Negative codes left in mintConfigError by Save, Open and Read so callers can tell which
    ''' stage failed after the constructor has already returned.
    ''' </summary>
    Public Const ERR_SAVEFAILED As Integer = -1
    Public Const ERR_OPENFAILED As Integer = -2
    Public Const ERR_READFAILED As Integer = -3
    Public Const ERR_NOFILEPATH As Integer = -4
    Public Const ERR_FILENOTFOUND As Integer = -5
#End Region
#Region "Private Variable Declarations"
    ''' <summary>
    ''' Full path of the config file, fixed by the constructor and used by both Open and Save.
    ''' </summary>
    Private mstrFileName As String = ""
    ''' <summary>
    ''' Holds the loaded document; it stays Nothing when Open fails, so GetEntry, SetEntry and Save
    ''' throw and report a failure through their callers' Catch blocks.
    ''' </summary>
    Private mXMLDoc As Xml.XmlDocument
    ''' <summary>
    ''' Only failure paths assign this, and nothing in the class resets it to 0, so a later success
    ''' keeps the earlier error code.
    ''' </summary>
    Private mintConfigError As Integer = 0
    Private mstrWorkingFolder As String = ""
    Private mstrTrackNoDir As String = ""
    Private mstrFailureDir As String = ""
    Private mstrUsersDir As String = ""
    Private mstrLogDir As String = ""
    Private mstrCaptureDir As String = ""
    ''' <summary>
    ''' Each setting below is a value field paired with a Key field giving the attribute name that
    ''' GetEntry and SetEntry use for it.
    ''' </summary>
    Private mstrAppGUID As String = ""
    Private mstrAppGUIDKey As String = "AppGUID"
    Private mflgTestMode As Boolean = False
    Private mstrTestModeKey As String = "TestMode"
    Private mintPackagePollFreq As Integer = 30000
    Private mstrPackagePollFreqKey As String = "PackagePollFreq"
    Private mintMinTrackNoCount As Integer = 35
    Private mstrMinTrackNoCountKey As String = "MinTrackNoCount"
    Private mintUserTNPollFreq As Integer = 60000
    Private mstrUserTNPollFreqKey As String = "UserTNPollFreq"
    Private mintLogSizeLimit As Integer = 100
    Private mstrLogSizeLimitKey As String = "LogSizeLimit"
    Private mstrDefaultWSURL As String = ""
    Private mstrDefaultWSURLKey As String = "DefaultWSURL"
    Private mstrProxyServer As String = ""
    Private mstrProxyServerKey As String = "ProxyServer"
    Private mstrProxyUserName As String = ""
    Private mstrProxyUserNameKey As String = "ProxyUserName"
    Private mstrProxyPWD As String = ""
    Private mstrProxyPWDKey As String = "ProxyPWD"
    Private mflgBypassProxy As Boolean = False
    Private mstrBypassProxyKey As String = "BypassProxy"
    Private mstrDefaultPrinter As String = ""
    Private mstrDefaultPrinterKey As String = "DefaultPrinter"
    Private mflgCommunalMode As Boolean = False
    Private mstrCommunalModeKey As String = "CommunalMode"
    Private mintCommunalTimeout As Integer = 10
    Private mstrCommunalTimeoutKey As String = "CommunalTimeout"
    Private mintSingleUserCheckFreq As Integer = 240
    Private mstrSingleUserCheckFreqKey As String = "SingleUserCheckFreq"
Private mintCommunalUserCheckFreq As Integer = 60
    Private mstrCommunalUserCheckFreqKey As String = "CommunalUserCheckFreq"
Private mstrDefScannerID As String = ""
    Private mstrDefScannerIDKey As String = "DefaultScanner"
    Private mstrDefCameraID As String = ""
    Private mstrDefCameraIDKey As String = "DefaultCamera"
    Private mScanColorDepth As skScanColorDepth = skScanColorDepth.Color
    Private mstrScanColorDepthKey As String = "ScanColorDepth"
    Private mintScanResolution As Integer = 200
    Private mstrScanResolutionKey As String = "ScanResolution"
    Private mintBWScanResolution As Integer = 300
    Private mstrBWScanResolutionKey As String = "BWScanResolution"
    Private mintScanBitDepth As Integer = 8
    Private mstrScanBitDepthKey As String = "ScanBitDepth"
    Private mScanDuplexMode As skScanDuplexMode = skScanDuplexMode.DuplexDisabled
    Private mstrScanDuplexModeKey As String = "ScanDuplexMode"
    Private mintDefPrintResolution As Integer = 200
    Private mstrDefPrintResolutionKey As String = "DefPrintResolution"
    Private mintCustomPrintResolution As Integer = 800
    Private mstrCustomPrintResolutionKey As String = "CustomPrintResolution"
    Private mintCaptureMode As Integer = 0
    Private mstrCaptureModeKey As String = "CaptureMode"
    Private mintFailoverScanResolution As Integer = 75
    Private mstrFailoverScanResolutionKey As String = "FailoverScanResolution"
    ''' <summary>
    ''' 7 * 512 is 3584; Read and SetDefaults use the same figure.
    ''' </summary>
    Private mintUploadFileSizeLimit As Integer = 7 * 512
    Private mstrUploadFileSizeLimitKey As String = "UploadFileSizeLimit"
    Private mflgHidePrintDialog As Boolean = False
    Private mstrHidePrintDialogKey As String = "HidePrintDialog"
    Private mflgAppendAutoOn As Boolean = False
    Private mstrAppendAutoOnKey As String = "AppendAutoOn"
    Private mintIECommPort As Integer = 13000
    Private mstrIECommPortKey As String = "IECommPort"
    Private mstrBlackIceDir As String = ""
    Private mstrBlackIceDirKey As String = "BlackIceDir"
    Private mflgHomeMode As Boolean = False
    Private mstrHomeModeKey As String = "HomeMode"
#End Region
#Region "Constructor"
    ''' <summary>
    ''' When pIsFullPath is True, pFileName is used exactly as given, nothing is copied and the
    ''' folder properties stay empty; otherwise pFileName is taken relative to the shared skate
    ''' folder.
    ''' </summary>
    Public Sub New(ByVal pFileName As String, ByVal pIsFullPath As Boolean)
        Dim strPath As String = ""
        Dim strDefault As String = ""
        ' Gives a path ending in "skate\", which InitializeDirectories depends on because it
        ' appends subfolder names with no separator.
        strPath = SkateLib.Utilities.EnsureBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)) & "skate\"
        Try
            If Not IO.Directory.Exists(strPath) Then
                IO.Directory.CreateDirectory(strPath)
            End If
        Catch ex As Exception
            'don't care what happens here, we are just checking that the default directory exists
        End Try
        If pIsFullPath Then
            mstrFileName = pFileName
        Else
            mstrFileName = strPath & pFileName
            ' The default config is copied only the first time, so a file already in the skate
            ' folder is never overwritten by the startup copy.
            If Not IO.File.Exists(mstrFileName) Then
                strDefault = SkateLib.Utilities.EnsureBackSlash(Application.StartupPath) & "skate.net.config"
                Try
                    IO.File.Copy(strDefault, mstrFileName)
                Catch ex As Exception
                    'we don't care what happens here, default config doesn't exist, use program defaults
                End Try
            End If
        End If
        If Not pIsFullPath Then
            Call InitializeDirectories(strPath)
        End If
        ' Open and Read report failure through their return values, and either failure leaves the
        ' fields at SetDefaults' values, although string fields such as the proxy settings keep
        ' whatever they held before.
        If Open() Then
            If Not Read() Then
                Call SetDefaults()
            End If
        Else
            Call SetDefaults()
        End If
    End Sub
#End Region
#Region "Properties"
    ''' <summary>
    ''' Zero while every stage has succeeded, otherwise one of the ERR_ constants from the most
    ''' recent failure.
    ''' </summary>
    Public ReadOnly Property ConfigError() As Integer
        Get
            ConfigError = mintConfigError
        End Get
    End Property
    Public Property CaptureMode() As Integer
        Get
            Return mintCaptureMode
        End Get
        Set(ByVal value As Integer)
            ' For example, 5 or -1 becomes 0. Read writes mintCaptureMode directly, so this check
            ' covers only callers that use the property.
            If value < 0 Or value > 2 Then
                value = 0
            End If
            mintCaptureMode = value
        End Set
    End Property
    Public Property HidePrintDialog() As Boolean
        Get
            HidePrintDialog = mflgHidePrintDialog
        End Get
        Set(ByVal Value As Boolean)
            mflgHidePrintDialog = Value
        End Set
    End Property
    ''' <summary>
    ''' No range check is made here; only Read replaces a stored value of 0 or less.
    ''' </summary>
    Public Property UploadFileSizeLimit() As Integer
        Get
            UploadFileSizeLimit = mintUploadFileSizeLimit
        End Get
        Set(ByVal value As Integer)
            mintUploadFileSizeLimit = value
        End Set
    End Property
    Public Property FailoverScanResolution() As Integer
        Get
            FailoverScanResolution = mintFailoverScanResolution
        End Get
        Set(ByVal Value As Integer)
            mintFailoverScanResolution = Value
        End Set
    End Property
    Public Property DefaultPrintResolution() As Integer
        Get
            Return mintDefPrintResolution
        End Get
        Set(ByVal value As Integer)
            mintDefPrintResolution = value
        End Set
    End Property
    Public Property CustomPrintResolution() As Integer
        Get
            Return mintCustomPrintResolution
        End Get
        Set(ByVal value As Integer)
            mintCustomPrintResolution = value
        End Set
    End Property
    Public Property ScanBitDepth() As Integer
        Get
            Return mintScanBitDepth
        End Get
        Set(ByVal value As Integer)
            mintScanBitDepth = value
        End Set
    End Property
    ''' <summary>
    ''' Read limits stored values to 100 to 600 in whole hundreds, but this setter accepts any
    ''' number.
    ''' </summary>
    Public Property ScanResolution() As Integer
        Get
            Return mintScanResolution
        End Get
        Set(ByVal value As Integer)
            mintScanResolution = value
        End Set
    End Property
    Public Property BWScanResolution() As Integer
        Get
            Return mintBWScanResolution
        End Get
        Set(ByVal value As Integer)
            mintBWScanResolution = value
        End Set
    End Property
    Public Property ScanColorDepth() As skScanColorDepth
        Get
            Return mScanColorDepth
        End Get
        Set(ByVal value As skScanColorDepth)
            mScanColorDepth = value
        End Set
    End Property
    Public Property ScanDuplexMode() As skScanDuplexMode
        Get
            Return mScanDuplexMode
        End Get
        Set(ByVal value As skScanDuplexMode)
            mScanDuplexMode = value
        End Set
    End Property
    Public Property DefaultScannerID() As String
        Get
            Return mstrDefScannerID
        End Get
        Set(ByVal value As String)
            mstrDefScannerID = value
        End Set
    End Property
    Public Property DefaultCameraID() As String
        Get
            Return mstrDefCameraID
        End Get
        Set(ByVal value As String)
            mstrDefCameraID = value
        End Set
    End Property
    Public Property AppGUID() As String
        Get
            Return mstrAppGUID
        End Get
        Set(ByVal Value As String)
            mstrAppGUID = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled only by InitializeDirectories, and Save does not write any of the folder paths, so
    ''' they are rebuilt on each construction.
    ''' </summary>
    Public Property WorkingFolder() As String
        Get
            WorkingFolder = mstrWorkingFolder
        End Get
        Set(ByVal Value As String)
            mstrWorkingFolder = Value
        End Set
    End Property
    Public Property TrackNoDir() As String
        Get
            TrackNoDir = mstrTrackNoDir
        End Get
        Set(ByVal Value As String)
            mstrTrackNoDir = Value
        End Set
    End Property
    Public Property FailureDir() As String
        Get
            FailureDir = mstrFailureDir
        End Get
        Set(ByVal Value As String)
            mstrFailureDir = Value
        End Set
    End Property
    Public Property TestMode() As Boolean
        Get
            TestMode = mflgTestMode
        End Get
        Set(ByVal Value As Boolean)
            mflgTestMode = Value
        End Set
    End Property
    Public Property PackagePollFreq() As Integer
        Get
            PackagePollFreq = mintPackagePollFreq
        End Get
        Set(ByVal Value As Integer)
            mintPackagePollFreq = Value
        End Set
    End Property
    Public Property UserTNPollFreq() As Integer
        Get
            UserTNPollFreq = mintUserTNPollFreq
        End Get
        Set(ByVal Value As Integer)
            mintUserTNPollFreq = Value
        End Set
    End Property
    Public Property MinTrackNoCount() As Integer
        Get
            Return mintMinTrackNoCount
        End Get
        Set(ByVal value As Integer)
            mintMinTrackNoCount = value
        End Set
    End Property
    Public Property CaptureDirectory() As String
        Get
            Return mstrCaptureDir
        End Get
        Set(ByVal Value As String)
            mstrCaptureDir = Value
        End Set
    End Property
    Public Property UsersDirectory() As String
        Get
            UsersDirectory = mstrUsersDir
        End Get
        Set(ByVal Value As String)
            mstrUsersDir = Value
        End Set
    End Property
    Public Property LogDir() As String
        Get
            LogDir = mstrLogDir
        End Get
        Set(ByVal Value As String)
            mstrLogDir = Value
        End Set
    End Property
    Public Property LogSizeLimit() As Integer
        Get
            LogSizeLimit = mintLogSizeLimit
        End Get
        Set(ByVal Value As Integer)
            mintLogSizeLimit = Value
        End Set
    End Property
    Public Property DefaultWSURL() As String
        Get
            DefaultWSURL = mstrDefaultWSURL
        End Get
        Set(ByVal Value As String)
            mstrDefaultWSURL = Value
        End Set
    End Property
    Public Property ProxyServer() As String
        Get
            ProxyServer = mstrProxyServer
        End Get
        Set(ByVal Value As String)
            mstrProxyServer = Value
        End Set
    End Property
    Public Property ProxyUserName() As String
        Get
            ProxyUserName = mstrProxyUserName
        End Get
        Set(ByVal Value As String)
            mstrProxyUserName = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept as plain text in memory; Save encrypts it on the way out and Read decrypts it on the
    ''' way in.
    ''' </summary>
    Public Property ProxyPWD() As String
        Get
            ProxyPWD = mstrProxyPWD
        End Get
        Set(ByVal Value As String)
            mstrProxyPWD = Value
        End Set
    End Property
    Public Property BypassProxy() As Boolean
        Get
            BypassProxy = mflgBypassProxy
        End Get
        Set(ByVal Value As Boolean)
            mflgBypassProxy = Value
        End Set
    End Property
    Public Property DefaultPrinter() As String
        Get
            DefaultPrinter = mstrDefaultPrinter
        End Get
        Set(ByVal Value As String)
            mstrDefaultPrinter = Value
        End Set
    End Property
    Public Property CommunalMode() As Boolean
        Get
            CommunalMode = mflgCommunalMode
        End Get
        Set(ByVal Value As Boolean)
            mflgCommunalMode = Value
        End Set
    End Property
    Public Property CommunalTimeout() As Integer
        Get
            CommunalTimeout = mintCommunalTimeout
        End Get
        Set(ByVal Value As Integer)
            mintCommunalTimeout = Value
        End Set
    End Property
    Public Property SingleUserCheckFrequency() As Integer
        Get
            SingleUserCheckFrequency = mintSingleUserCheckFreq
        End Get
        Set(ByVal Value As Integer)
            mintSingleUserCheckFreq = Value
        End Set
    End Property
    Public Property CommunalUserCheckFrequency() As Integer
        Get
            CommunalUserCheckFrequency = mintCommunalUserCheckFreq
        End Get
        Set(ByVal Value As Integer)
            mintCommunalUserCheckFreq = Value
        End Set
    End Property
    Public Property AppendAutoOn() As Boolean
        Get
            Return mflgAppendAutoOn
        End Get
        Set(ByVal Value As Boolean)
            mflgAppendAutoOn = Value
        End Set
    End Property
    Public Property IECommPort() As Integer
        Get
            Return mintIECommPort
        End Get
        Set(ByVal Value As Integer)
            mintIECommPort = Value
        End Set
    End Property
    ''' <summary>
    ''' Read adds a trailing backslash to a non-empty stored value, while this setter keeps the
    ''' value exactly as given.
    ''' </summary>
    Public Property BlackIceDirectory() As String
        Get
            Return mstrBlackIceDir
        End Get
        Set(ByVal Value As String)
            mstrBlackIceDir = Value
        End Set
    End Property
    Public Property HomeMode() As Boolean
        Get
            Return mflgHomeMode
        End Get
        Set(ByVal Value As Boolean)
            mflgHomeMode = Value
        End Set
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Every setting is written into the in-memory document before the single Save call, so a
    ''' failure partway through leaves the file on disk untouched.
    ''' </summary>
    Public Function Save() As Boolean
        Dim strBuffer As New System.Text.StringBuilder(50)
        Dim strTemp As String = ""
        Try
            Call SetEntry(mstrTestModeKey, mflgTestMode.ToString())
            Call SetEntry(mstrPackagePollFreqKey, mintPackagePollFreq.ToString())
            Call SetEntry(mstrMinTrackNoCountKey, mintMinTrackNoCount.ToString())
            Call SetEntry(mstrUserTNPollFreqKey, mintUserTNPollFreq.ToString())
            Call SetEntry(mstrLogSizeLimitKey, mintLogSizeLimit.ToString())
            Call SetEntry(mstrDefaultWSURLKey, mstrDefaultWSURL)
            Call SetEntry(mstrProxyServerKey, mstrProxyServer)
            Call SetEntry(mstrProxyUserNameKey, mstrProxyUserName)
            ' Encrypted here and decrypted in Read, so the two calls must stay paired.
            Call SetEntry(mstrProxyPWDKey, basUtilities.Encrypt(mstrProxyPWD))
            Call SetEntry(mstrBypassProxyKey, mflgBypassProxy.ToString())
            Call SetEntry(mstrDefaultPrinterKey, mstrDefaultPrinter)
            Call SetEntry(mstrAppGUIDKey, mstrAppGUID)
            Call SetEntry(mstrCommunalModeKey, mflgCommunalMode.ToString())
            Call SetEntry(mstrCommunalTimeoutKey, mintCommunalTimeout.ToString())
            Call SetEntry(mstrSingleUserCheckFreqKey, mintSingleUserCheckFreq.ToString())
            Call SetEntry(mstrCommunalUserCheckFreqKey, mintCommunalUserCheckFreq.ToString())
            Call SetEntry(mstrDefScannerIDKey, mstrDefScannerID)
            Call SetEntry(mstrDefCameraIDKey, mstrDefCameraID)
            ' CStr on an enum gives its numeric value, such as "1", which is what Read expects to
            ' parse back.
            Call SetEntry(mstrScanColorDepthKey, CStr(mScanColorDepth))
            Call SetEntry(mstrScanResolutionKey, mintScanResolution.ToString())
            Call SetEntry(mstrBWScanResolutionKey, mintBWScanResolution.ToString())
            Call SetEntry(mstrScanBitDepthKey, mintScanBitDepth.ToString())
            Call SetEntry(mstrScanDuplexModeKey, CStr(mScanDuplexMode))
            Call SetEntry(mstrDefPrintResolutionKey, mintDefPrintResolution.ToString())
            Call SetEntry(mstrCustomPrintResolutionKey, mintCustomPrintResolution.ToString())
            Call SetEntry(mstrFailoverScanResolutionKey, mintFailoverScanResolution.ToString())
            Call SetEntry(mstrUploadFileSizeLimitKey, mintUploadFileSizeLimit.ToString())
            Call SetEntry(mstrHidePrintDialogKey, mflgHidePrintDialog.ToString())
            Call SetEntry(mstrAppendAutoOnKey, mflgAppendAutoOn.ToString())
            Call SetEntry(mstrIECommPortKey, mintIECommPort.ToString())
            Call SetEntry(mstrBlackIceDirKey, mstrBlackIceDir)
            ' Booleans are written as "True" or "False" through ToString and read back with
            ' StringToBool.
            Call SetEntry(mstrHomeModeKey, mflgHomeMode.ToString)
            Call SetEntry(mstrCaptureModeKey, mintCaptureMode.ToString())
            ' Saving to the same path replaces the file that Open loaded.
            mXMLDoc.Save(mstrFileName)
        Catch ex As Exception
            ' This also catches the case where Open failed and mXMLDoc is Nothing.
            mintConfigError = ERR_SAVEFAILED
            Return False
        End Try
        Return True
    End Function
#End Region
#Region "Private Methods"
    Private Function Open() As Boolean
        ' The checks run in order, so an empty path reports ERR_NOFILEPATH even though the file
        ' could not exist either.
        If mstrFileName = "" Then
            mintConfigError = ERR_NOFILEPATH
            Return False
        End If
        If Not IO.File.Exists(mstrFileName) Then
            mintConfigError = ERR_FILENOTFOUND
            Return False
        End If
        mstrFileName = mstrFileName
        Try
            mXMLDoc = New Xml.XmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities referenced by the
            ' file.
            mXMLDoc.XmlResolver = Nothing
            ' A malformed file throws here, and the Catch turns that into ERR_OPENFAILED.
            mXMLDoc.Load(mstrFileName)
            Return True
        Catch ex As Exception
            mintConfigError = ERR_OPENFAILED
            Return False
        End Try
    End Function
    ''' <summary>
    ''' All reads share one Try, so an exception partway through leaves earlier fields updated and
    ''' later ones unchanged before returning False.
    ''' </summary>
    Private Function Read() As Boolean
        Dim intValue As Integer = 0
        Dim strValue As String = ""
        Try
            ' No empty-string check is made here, unlike HidePrintDialog below, so a missing
            ' attribute gives whatever basUtilities.StringToBool returns for "".
            strValue = GetEntry(mstrTestModeKey)
            mflgTestMode = basUtilities.StringToBool(strValue)
            strValue = GetEntry(mstrHidePrintDialogKey)
            ' GetEntry returns "" for a missing attribute, so a missing attribute is treated as
            ' False.
            If strValue.Length = 0 Then
                mflgHidePrintDialog = False
            Else
                mflgHidePrintDialog = SkateLib.Utilities.StringToBool(strValue)
            End If
            strValue = GetEntry(mstrCommunalModeKey)
            If strValue.Length = 0 Then
                mflgCommunalMode = False
            Else
                mflgCommunalMode = SkateLib.Utilities.StringToBool(strValue)
            End If
            strValue = GetEntry(mstrCommunalTimeoutKey)
            mintCommunalTimeout = SkateLib.Utilities.StringToInt(strValue)
            ' For example, a stored 0 becomes 10.
            If mintCommunalTimeout < 1 Then mintCommunalTimeout = 10
            strValue = GetEntry(mstrPackagePollFreqKey)
            mintPackagePollFreq = basUtilities.StringToInt(strValue)
            ' Values below the floor are raised to 60000, not to 30000. For example, 20000 becomes
            ' 60000, while 30000 stays as it is.
            If mintPackagePollFreq < 30000 Then mintPackagePollFreq = 60000
            strValue = GetEntry(mstrMinTrackNoCountKey)
            mintMinTrackNoCount = basUtilities.StringToInt(strValue)
            ' This is a floor: 10 becomes 35, while 50 is kept.
            If mintMinTrackNoCount < 35 Then mintMinTrackNoCount = 35
            strValue = GetEntry(mstrUserTNPollFreqKey)
            mintUserTNPollFreq = basUtilities.StringToInt(strValue)
            If mintUserTNPollFreq < 60000 Then mintUserTNPollFreq = 60000
            strValue = GetEntry(mstrLogSizeLimitKey)
            mintLogSizeLimit = basUtilities.StringToInt(strValue)
            ' For example, 40 becomes 100, while 50 is kept.
            If mintLogSizeLimit < 50 Then mintLogSizeLimit = 100
            mstrAppGUID = GetEntry(mstrAppGUIDKey)
            If mstrAppGUID.Length = 0 Then mstrAppGUID = "00000000-0000-0000-0000-000000000000"
            mstrDefaultWSURL = GetEntry(mstrDefaultWSURLKey)
            mstrProxyServer = GetEntry(mstrProxyServerKey)
            mstrProxyUserName = GetEntry(mstrProxyUserNameKey)
            strValue = GetEntry(mstrProxyPWDKey)
            mstrProxyPWD = basUtilities.Decrypt(strValue)
            strValue = GetEntry(mstrBypassProxyKey)
            mflgBypassProxy = SkateLib.Utilities.StringToBool(strValue)
            mstrDefaultPrinter = GetEntry(mstrDefaultPrinterKey)
            strValue = GetEntry(mstrSingleUserCheckFreqKey)
            mintSingleUserCheckFreq = SkateLib.Utilities.StringToInt(strValue)
            ' Values below 30 become 240 here and 60 for the communal setting below.
            If mintSingleUserCheckFreq < 30 Then mintSingleUserCheckFreq = 240
            strValue = GetEntry(mstrCommunalUserCheckFreqKey)
            mintCommunalUserCheckFreq = SkateLib.Utilities.StringToInt(strValue)
            If mintCommunalUserCheckFreq < 30 Then mintCommunalUserCheckFreq = 60
            mstrDefScannerID = GetEntry(mstrDefScannerIDKey)
            mstrDefCameraID = GetEntry(mstrDefCameraIDKey)
            strValue = GetEntry(mstrScanColorDepthKey)
            ' The integer is assigned to the enum unchecked, so the Select that follows is what
            ' limits it to defined members.
            mScanColorDepth = SkateLib.Utilities.StringToInt(strValue)
            Select Case mScanColorDepth
                Case skScanColorDepth.BlackWhite, skScanColorDepth.Color
                    'do nothing
                Case Else
                    mScanColorDepth = skScanColorDepth.Color
            End Select
            strValue = GetEntry(mstrScanDuplexModeKey)
            mScanDuplexMode = SkateLib.Utilities.StringToInt(strValue)
            Select Case mScanDuplexMode
                Case skScanDuplexMode.DuplexDisabled, skScanDuplexMode.DuplexEnabled, skScanDuplexMode.DuplexPrompt
                    'do nothing
                Case Else
                    mScanDuplexMode = skScanDuplexMode.DuplexDisabled
            End Select
            strValue = GetEntry(mstrScanResolutionKey)
            mintScanResolution = SkateLib.Utilities.StringToInt(strValue)
            ' For example, 700 becomes 200 here. 250 passes this range test, but the Mod check
            ' below turns it into 200 because 250 Mod 100 is 50.
            If mintScanResolution < 100 Then
                mintScanResolution = 200
            ElseIf mintScanResolution > 600 Then
                mintScanResolution = 200
            End If
            If mintScanResolution Mod 100 <> 0 Then mintScanResolution = 200
            strValue = GetEntry(mstrBWScanResolutionKey)
            mintBWScanResolution = SkateLib.Utilities.StringToInt(strValue)
            If mintBWScanResolution < 100 Then
                mintBWScanResolution = 300
            ElseIf mintBWScanResolution > 600 Then
                mintBWScanResolution = 300
            End If
            ' Same rule as ScanResolution but falling back to 300, so 350 becomes 300.
            If mintBWScanResolution Mod 100 <> 0 Then mintBWScanResolution = 300
            strValue = GetEntry(mstrScanBitDepthKey)
            mintScanBitDepth = SkateLib.Utilities.StringToInt(strValue)
            ' Only 1 to 24 is kept, so 32 or 0 becomes 8.
            If mintScanBitDepth > 24 Then
                mintScanBitDepth = 8
            ElseIf mintScanBitDepth < 1 Then
                mintScanBitDepth = 8
            End If
            strValue = GetEntry(mstrDefPrintResolutionKey)
            mintDefPrintResolution = SkateLib.Utilities.StringToInt(strValue)
            If mintDefPrintResolution < 100 Then
                mintDefPrintResolution = 200
            ElseIf mintDefPrintResolution > 600 Then
                mintDefPrintResolution = 200
            End If
            If mintDefPrintResolution Mod 100 <> 0 Then mintDefPrintResolution = 200
            strValue = GetEntry(mstrCustomPrintResolutionKey)
            mintCustomPrintResolution = SkateLib.Utilities.StringToInt(strValue)
            ' Only the range is checked here, with no whole-hundred rule, so 1250 is kept.
            If mintCustomPrintResolution < 100 Or mintCustomPrintResolution > 3000 Then mintCustomPrintResolution = 800
            strValue = GetEntry(mstrFailoverScanResolutionKey)
            mintFailoverScanResolution = SkateLib.Utilities.StringToInt(strValue)
            ' Only exactly 0 is replaced; a negative stored value is kept.
            If (mintFailoverScanResolution = 0) Then mintFailoverScanResolution = 75
            strValue = GetEntry(mstrUploadFileSizeLimitKey)
            ' StringToInt is used here, as for the other numbers, so a missing attribute does not
            ' end Read.
            mintUploadFileSizeLimit = SkateLib.Utilities.StringToInt(strValue)
            ' For example, 0 or -5 becomes 3584.
            If mintUploadFileSizeLimit <= 0 Then mintUploadFileSizeLimit = 7 * 512
            strValue = GetEntry(mstrAppendAutoOnKey)
            ' A missing attribute turns this on, whereas SetDefaults turns it off, so the result
            ' depends on which path the constructor took.
            If strValue.Length = 0 Then
                mflgAppendAutoOn = True
            Else
                mflgAppendAutoOn = SkateLib.Utilities.StringToBool(strValue)
            End If
            strValue = GetEntry(mstrIECommPortKey)
            mintIECommPort = SkateLib.Utilities.StringToInt(strValue)
            ' Only 0 is replaced, so any other stored number, including a negative one, is kept.
            If (mintIECommPort = 0) Then mintIECommPort = 13000
            mstrBlackIceDir = GetEntry(mstrBlackIceDirKey)
            If mstrBlackIceDir.Length > 0 Then
                ' Adding the trailing backslash lets callers append file names directly.
                mstrBlackIceDir = SkateLib.Utilities.EnsureBackSlash(mstrBlackIceDir)
            End If
            strValue = GetEntry(mstrHomeModeKey)
            If strValue.Length = 0 Then
                mflgHomeMode = False
            Else
                mflgHomeMode = SkateLib.Utilities.StringToBool(strValue)
            End If
            strValue = GetEntry(mstrCaptureModeKey)
            ' Unlike the CaptureMode setter, this assignment is not limited to 0 to 2.
            mintCaptureMode = SkateLib.Utilities.StringToInt(strValue)
        Catch ex As Exception
            ' Returning False makes the constructor call SetDefaults, which overwrites the numbers
            ' and flags read so far but not the strings.
            mintConfigError = ERR_READFAILED
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Only numeric and Boolean settings are reset here; strings such as the proxy values, AppGUID
    ''' and device IDs keep their current values.
    ''' </summary>
    Private Sub SetDefaults()
        mflgTestMode = False
        mintPackagePollFreq = 30000
        mintMinTrackNoCount = 35
        mintUserTNPollFreq = 60000
        mintLogSizeLimit = 100
        mflgCommunalMode = False
        mintCommunalTimeout = 10
        mintScanResolution = 200
        mintBWScanResolution = 300
        mintScanBitDepth = 8
        mintDefPrintResolution = 200
        mintCustomPrintResolution = 800
        mintFailoverScanResolution = 75
        mintUploadFileSizeLimit = 7 * 512
        mflgHidePrintDialog = False
        mflgAppendAutoOn = False
        mintIECommPort = 13000
        mflgHomeMode = False
    End Sub
    ''' <summary>
    ''' GetElementsByTagName searches the whole document, so the first element with the section name
    ''' in document order is used. An absent attribute and an empty one both return "".
    ''' </summary>
    Private Function GetEntry(ByVal sEntry As String, Optional ByVal sSection As String = "Settings") As String
        Dim xNodes As Xml.XmlNodeList
        Dim xNode As Xml.XmlNode
        Dim xAttributes As Xml.XmlAttributeCollection
        Dim xNamedNode As Xml.XmlNode
        xNodes = mXMLDoc.GetElementsByTagName(sSection)
        ' Item returns Nothing when no such element exists, and the next line then throws, so a
        ' file without the section makes Read fail.
        xNode = xNodes.Item(0)
        xAttributes = xNode.Attributes
        xNamedNode = xAttributes.GetNamedItem(sEntry)
        If xNamedNode Is Nothing Then
            Return ""
        Else
            Return xNamedNode.Value
        End If
    End Function
    ''' <summary>
    ''' Changes only the in-memory document. If the attribute is missing it is created, otherwise it
    ''' is overwritten, so repeated calls never duplicate an attribute.
    ''' </summary>
    Private Sub SetEntry(ByVal sEntry As String, ByVal sValue As String, Optional ByVal sSection As String = "Settings")
        Dim xNodes As Xml.XmlNodeList
        Dim xNode As Xml.XmlNode
        Dim xAttributes As Xml.XmlAttributeCollection
        Dim xNamedNode As Xml.XmlNode
        xNodes = mXMLDoc.GetElementsByTagName(sSection)
        xNode = xNodes.Item(0)
        xAttributes = xNode.Attributes
        xNamedNode = xAttributes.GetNamedItem(sEntry)
        If xNamedNode Is Nothing Then
            Dim xNewAttr As Xml.XmlAttribute
            xNewAttr = mXMLDoc.CreateAttribute(sEntry)
            xNewAttr.Value = sValue
            xAttributes.SetNamedItem(xNewAttr)
        Else
            xNamedNode.Value = sValue
        End If
    End Sub
    ''' <summary>
    ''' pBasePath must end with a backslash. Each path field is assigned before its folder is
    ''' created, so the properties hold the paths even when creation fails.
    ''' </summary>
    Private Sub InitializeDirectories(ByVal pBasePath As String)
        ' A failure creating one folder moves on to the next statement instead of stopping the
        ' remaining folders or the constructor.
        On Error Resume Next
        mstrWorkingFolder = pBasePath & "working\"
        If Not IO.Directory.Exists(mstrWorkingFolder) Then
            IO.Directory.CreateDirectory(mstrWorkingFolder)
        End If
        mstrTrackNoDir = pBasePath & "trackno\"
        If Not IO.Directory.Exists(mstrTrackNoDir) Then
            IO.Directory.CreateDirectory(mstrTrackNoDir)
        End If
        mstrFailureDir = pBasePath & "failover\"
        If Not IO.Directory.Exists(mstrFailureDir) Then
            IO.Directory.CreateDirectory(mstrFailureDir)
        End If
        mstrUsersDir = pBasePath & "users\"
        If Not IO.Directory.Exists(mstrUsersDir) Then
            IO.Directory.CreateDirectory(mstrUsersDir)
        End If
        mstrLogDir = pBasePath & "log\"
        If Not IO.Directory.Exists(mstrLogDir) Then
            IO.Directory.CreateDirectory(mstrLogDir)
        End If
        mstrCaptureDir = pBasePath & "capture\"
        If Not IO.Directory.Exists(mstrCaptureDir) Then
            IO.Directory.CreateDirectory(mstrCaptureDir)
        End If
    End Sub
#End Region
End Class
