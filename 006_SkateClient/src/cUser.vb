' Holds one user's profile and persists it as an XML user file: identity, scan resolutions,
' feature flags and a list of servers, each with its own codes, recipients, notes, teams, payers
' and fields. LoadFile and LoadXML parse XML into an XmlDocument and pass it to LoadXMLDoc, which
' rebuilds the header, user settings and server list from fixed XPath locations. BuildUserFile
' writes the same structure back through an XmlTextWriter, and Save wraps that write with a
' temporary rename of the existing file. Update loads a payload string, overlays the login name
' and password, and optionally saves; ActivateAccount calls Update once an activation request
' succeeds. The PATH_ and ELEMENT_ strings are the names shared by reader and writer, and the
' per-server reader picks child elements by index, so the writer's element order and the reader's
' indexes must change together.
Imports System.IO
Imports SkateLib

''' <summary>
''' Declared MustInherit, so only a derived class that implements Login, Logout and ChangeLogin can
''' be created; the loading and saving logic below is shared by all of them.
''' </summary>
Public MustInherit Class cUser

    ''' <summary>
    ''' Absolute XPath expressions for single-valued elements under Payload and Payload/User, passed
    ''' to Utilities.GetElementValue against the whole document. Nothing in the class reassigns
    ''' these fields.
    ''' </summary>
    Private PATH_PAYLOADSOURCE As String = "/Payload/PayloadSource"
    Private PATH_PAYLOADTYPE As String = "/Payload/PayloadType"
    Private PATH_SOURCEVERSION As String = "/Payload/SourceVersion"
    Private PATH_PAYLOADDATE As String = "/Payload/PayloadDate"
    Private PATH_LOGINNAME As String = "/Payload/User/LoginName"
    Private PATH_RHAID As String = "/Payload/User/RHAID"
    Private PATH_RHANAME As String = "/Payload/User/RHAName"
    Private PATH_WSURL As String = "/Payload/User/WSURL"
    Private PATH_WSTIMEOUT As String = "/Payload/User/WSTimeout"
    Private PATH_ALLOWFAILOVER As String = "/Payload/User/AllowFailover"
    Private PATH_SALESDEMO As String = "/Payload/User/SalesDemo"
    Private PATH_ALLOWHOMEMODE As String = "/Payload/User/AllowHomeMode"
    Private PATH_ALLOWEXPORT As String = "/Payload/User/AllowExport"
    Private PATH_XRES As String = "/Payload/User/XRes"
    Private PATH_YRES As String = "/Payload/User/YRes"
    Private PATH_PASSPHRASE As String = "/Payload/User/PassPhrase"
    Private PATH_ACTIVE As String = "/Payload/User/Active"
    Private PATH_ISMANUALFAXENTRYENABLED As String = "/Payload/User/IsManualFaxEntryEnabled"
    Private PATH_ISFAXVALIDATIONREQUIRED As String = "/Payload/User/IsFaxValidationRequired"
    Private PATH_ISPATIENTINDEXINGREQUIRED As String = "/Payload/User/IsPatientIndexingRequired"
    Private PATH_ISFAXCOVERSHEETREQUIRED As String = "/Payload/User/IsFaxCoversheetRequired"
    Private PATH_ISFAXFROMCUSTOMTEXTENABLED As String = "/Payload/User/IsFaxFromCustomTextEnabled"
    Private PATH_FAXFROMCUSTOMTEXT As String = "/Payload/User/FaxFromCustomText"
    ''' <summary>
    ''' Selects every Server element under the user's ServerList; each match becomes one cServer in
    ''' a freshly built list. The relative paths that follow are evaluated against a single Server
    ''' node, or against a NotifyRecip or CustomField node, so each finds only that node's own
    ''' children.
    ''' </summary>
    Private PATH_SERVER As String = "/Payload/User/ServerList/Server"
    Private PATH_DESTCODE As String = "DestCodes/DestCode"
    Private PATH_BLACKLISTNUMBER As String = "BlackList/BlackListNumber"
    Private PATH_FAXRECIP As String = "FaxRecips/FaxRecip"
    Private PATH_FAXFAVORITE As String = "FaxFavorites/FaxFavorite"
    Private PATH_COVERSHEETNOTE As String = "CSNotes/CSNote"
    Private PATH_TEAM As String = "TeamList/Team"
    Private PATH_USEHOMESERVER As String = "/Payload/User/UseHomeServer"
    Private PATH_LASTUSEDSERVER As String = "/Payload/User/LastUsedServer"
    Private PATH_USEHOMETEAM As String = "/Payload/User/UseHomeTeam"
    Private PATH_LASTUSEDTEAM As String = "/Payload/User/LastUsedTeam"
    Private PATH_CAPTUREDIALOGWIDTH As String = "/Payload/User/DialogWidth"
    ''' <summary>
    ''' This text must match ELEMENT_CAPTUREDIALOGHEIGHT exactly, because BuildUserFile writes the
    ''' height under one name and LoadXMLDoc looks it up under the other.
    ''' </summary>
    Private PATH_CAPTUREDIALOGHEIGHT As String = "/Payload/User/DialogHeigth"
    Private PATH_NOTIFYRECIP As String = "NotifyList/NotifyRecip"
    ''' <summary>
    ''' Evaluated against one NotifyRecip node rather than a Server node, so it finds only the
    ''' secondary recipients nested inside that recipient's SecGroup element.
    ''' </summary>
    Private PATH_NOTIFYSECGROUPRECIP As String = "SecGroup/NotifyRecip"
    Private PATH_CUSTOMFIELD As String = "CustomFields/CustomField"
    Private PATH_FIELDVALUEITEM As String = "FieldValueItems/FieldValueItem"
    Private PATH_PAYER As String = "PayerList/Payer"
    Private PATH_STANDARDFIELD As String = "StandardFields/StandardField"

    ''' <summary>
    ''' Element names that BuildUserFile writes. Each one has to produce the path that the matching
    ''' PATH_ field, or the child index in LoadXMLDoc, expects on load.
    ''' </summary>
    Private ELEMENT_PAYLOAD As String = "Payload"
    Private ELEMENT_PAYLOADSOURCE As String = "PayloadSource"
    Private ELEMENT_PAYLOADTYPE As String = "PayloadType"
    Private ELEMENT_SOURCEVERSION As String = "SourceVersion"
    Private ELEMENT_PAYLOADDATE As String = "PayloadDate"
    Private ELEMENT_USER As String = "User"
    Private ELEMENT_LOGINNAME As String = "LoginName"
    Private ELEMENT_RHAID As String = "RHAID"
    Private ELEMENT_RHANAME As String = "RHAName"
    Private ELEMENT_WSURL As String = "WSURL"
    Private ELEMENT_WSTIMEOUT As String = "WSTimeout"
    Private ELEMENT_ALLOWFAILOVER As String = "AllowFailover"
    Private ELEMENT_SALESDEMO As String = "SalesDemo"
    Private ELEMENT_ALLOWHOMEMODE As String = "AllowHomeMode"
    Private ELEMENT_ALLOWEXPORT As String = "AllowExport"
    Private ELEMENT_XRES As String = "XRes"
    Private ELEMENT_YRES As String = "YRes"
    Private ELEMENT_PASSPHRASE As String = "PassPhrase"
    Private ELEMENT_ACTIVE As String = "Active"
    Private ELEMENT_ISMANUALFAXENTRYENABLED As String = "IsManualFaxEntryEnabled"
    Private ELEMENT_ISFAXVALIDATIONREQUIRED As String = "IsFaxValidationRequired"
    Private ELEMENT_ISPATIENTINDEXINGREQUIRED As String = "IsPatientIndexingRequired"
    Private ELEMENT_ISFAXCOVERSHEETREQUIRED As String = "IsFaxCoversheetRequired"
    Private ELEMENT_ISFAXFROMCUSTOMTEXTENABLED As String = "IsFaxFromCustomTextEnabled"
    Private ELEMENT_FAXFROMCUSTOMTEXT As String = "FaxFromCustomText"
    Private ELEMENT_SERVERLIST As String = "ServerList"
    Private ELEMENT_SERVER As String = "Server"
    Private ELEMENT_SERVERID As String = "ServerID"
    Private ELEMENT_SERVERNAME As String = "ServerName"
    Private ELEMENT_MACHINENAME As String = "MachineName"
    Private ELEMENT_UPLOADDIR As String = "UploadDir"
    Private ELEMENT_ISDEFAULT As String = "IsDefault"
    Private ELEMENT_FAXCERTEQUIPPED As String = "FaxCertEquipped"
    Private ELEMENT_DESTCODES As String = "DestCodes"
    Private ELEMENT_DESTCODE As String = "DestCode"
    Private ELEMENT_DESTCODEID As String = "CodeID"
    Private ELEMENT_DESTCODEDESC As String = "CodeDesc"
    Private ELEMENT_FAXRECIPS As String = "FaxRecips"
    Private ELEMENT_FAXRECIP As String = "FaxRecip"
    Private ELEMENT_FAXFAVORITES As String = "FaxFavorites"
    Private ELEMENT_FAXFAVORITE As String = "FaxFavorite"
    Private ELEMENT_FAXRECIPDIALID As String = "DialID"
    Private ELEMENT_FAXRECIPGROUPNAME As String = "GroupName"
    Private ELEMENT_FAXRECIPPHONENUM As String = "PhoneNum"
    Private ELEMENT_FAXRECIPNAME As String = "RecipName"
    Private ELEMENT_CSNOTES As String = "CSNotes"
    Private ELEMENT_CSNOTE As String = "CSNote"
    Private ELEMENT_CSNOTEID As String = "CSNoteID"
    Private ELEMENT_CSNOTETYPEID As String = "CSNoteTypeID"
    Private ELEMENT_CSNOTEUSERID As String = "CSNoteUserID"
    Private ELEMENT_CSNOTESUBJECT As String = "CSNoteSubject"
    Private ELEMENT_CSNOTEBODY As String = "CSNoteBody"
    Private ELEMENT_TEAMLIST As String = "TeamList"
    Private ELEMENT_TEAM As String = "Team"
    Private ELEMENT_TEAMID As String = "TeamID"
    Private ELEMENT_TEAMDESCRIPTION As String = "TeamDescription"
    Private ELEMENT_TEAMHOSPITAL As String = "TeamHospital"
    Private ELEMENT_TEAMDEPARTMENT As String = "TeamDepartment"
    Private ELEMENT_TEAMSERVERID As String = "TeamServerID"
    Private ELEMENT_TEAMFAXCERTEQUIPPED As String = "TeamFaxCertEquipped"
    Private ELEMENT_ISDEFAULTTEAM As String = "IsDefaultTeam"
    Private ELEMENT_USEHOMESERVER As String = "UseHomeServer"
    Private ELEMENT_LASTUSEDSERVER As String = "LastUsedServer"
    Private ELEMENT_USEHOMETEAM As String = "UseHomeTeam"
    Private ELEMENT_LASTUSEDTEAM As String = "LastUsedTeam"
    Private ELEMENT_NOTIFYLIST As String = "NotifyList"
    Private ELEMENT_NOTIFYRECIP As String = "NotifyRecip"
    Private ELEMENT_NOTIFYRECIPID As String = "NotifyRecipID"
    Private ELEMENT_NOTIFYRECIPNAME As String = "NotifyRecipName"
    Private ELEMENT_NOTIFYRECIPTYPE As String = "NotifyRecipType"
    Private ELEMENT_NOTIFYRECIPSECGROUP As String = "SecGroup"
    Private ELEMENT_PAYERLIST As String = "PayerList"
    Private ELEMENT_PAYER As String = "Payer"
    Private ELEMENT_PAYERNAME As String = "PayerName"
    Private ELEMENT_CUSTOMFIELDS As String = "CustomFields"
    Private ELEMENT_CUSTOMFIELD As String = "CustomField"
    Private ELEMENT_FIELDID As String = "FieldID"
    Private ELEMENT_FIELDTYPE As String = "FieldType"
    Private ELEMENT_FIELDNAME As String = "FieldName"
    Private ELEMENT_DEFAULTVALUE As String = "DefaultValue"
    Private ELEMENT_REQUIRED As String = "Required"
    Private ELEMENT_ACTUALVALUE As String = "ActualValue"
    Private ELEMENT_FIELDVALUEITEMS As String = "FieldValueItems"
    Private ELEMENT_FIELDVALUEITEM As String = "FieldValueItem"
    Private ELEMENT_FIELDVALUE As String = "FieldValue"
    Private ELEMENT_STANDARDFIELDS As String = "StandardFields"
    Private ELEMENT_STANDARDFIELD As String = "StandardField"
    ''' <summary>
    ''' Standard fields reuse the names FieldID and Required that custom fields also use. Each list
    ''' is read under its own parent path, so the shared names do not collide.
    ''' </summary>
    Private ELEMENT_STANDARDFIELDID As String = "FieldID"
    Private ELEMENT_STANDARDFIELDREQUIRED As String = "Required"
    Private ELEMENT_STANDARDFIELDDESCRIPTION As String = "Description"
    Private ELEMENT_BLACKLIST As String = "BlackList"
    Private ELEMENT_BLACKLISTNUMBER As String = "BlackListNumber"
    Private ELEMENT_NUMBER As String = "Number"
    Private ELEMENT_CAPTUREDIALOGWIDTH As String = "DialogWidth"
    Private ELEMENT_CAPTUREDIALOGHEIGHT As String = "DialogHeigth"

    'Member Properties
    Private mstrPayloadSource As String = "SkateClient"
    ''' <summary>
    ''' This is only an initial value. BuildUserFile always writes the fixed PayloadType
    ''' UserPackage, and LoadXMLDoc replaces this field with whatever the document holds.
    ''' </summary>
    Private mstrPayloadType As String = "SkateUser"
    ''' <summary>
    ''' Taken from the running application's version when the object is built. BuildUserFile reads
    ''' Application.ProductVersion again at write time instead of using this field.
    ''' </summary>
    Private mstrSourceVersion As String = Application.ProductVersion.ToString
    ''' <summary>
    ''' Defaults to the construction time. LoadXMLDoc replaces it only when the stored PayloadDate
    ''' parses as a date, and BuildUserFile writes the current time instead for any year before
    ''' 2000.
    ''' </summary>
    Private mdtPayloadDate As Date = Now
    Private mstrLoginName As String = ""
    Private mstrRHAID As String = ""
    Private mstrRHAName As String = ""
    Private mstrWSURL As String = ""
    ''' <summary>
    ''' Default timeout. LoadXMLDoc sets it back to this same 15000 on every load and does not read
    ''' a stored WSTimeout value.
    ''' </summary>
    Private mintWSTimeout As Integer = 15000
    Private mflgAllowFailover As Boolean = True
    Private mflgSalesDemo As Boolean = False
    Private mflgAllowHomeMode As Boolean = False
    Private mflgAllowExport As Boolean = False
    ''' <summary>
    ''' The default resolution of 200 on both axes is also what Clear restores, and what LoadXMLDoc
    ''' falls back to when a loaded pair is below 100 horizontally or 96 vertically.
    ''' </summary>
    Private mshtXRes As Short = 200
    Private mshtYRes As Short = 200
    Private mstrPassPhrase As String = ""
    ''' <summary>
    ''' Starts False here, but LoadXMLDoc sets it True when the document has no Active element.
    ''' </summary>
    Private mflgActive As Boolean = False
    Private mflgIsManualFaxEntryEnabled As Boolean = True
    Private mflgIsFaxValidationRequired As Boolean = False
    Private mflgIsPatientIndexingRequired As Boolean = False
    Private mflgIsFaxCoversheetRequired As Boolean = False
    Private mflgIsFaxFromCustomTextEnabled As Boolean = False
    Private mstrFaxFromCustomText As String = ""
    ''' <summary>
    ''' Created in the constructor and replaced with a new cServerList by Clear and by each
    ''' LoadXMLDoc pass. The class itself never sets it to Nothing.
    ''' </summary>
    Private mobjServerList As cServerList
    Private mstrUserFileName As String = ""
    Private mstrUserFilePath As String = ""
    ''' <summary>
    ''' Set only from outside through NoUserFile. ValidUser combines it with the server count.
    ''' </summary>
    Private mflgNoUserFile As Boolean = False
    Private mflgLoggedIn As Boolean = False
    ''' <summary>
    ''' User-level team list. BuildUserFile and LoadXMLDoc handle only each server's own TeamList,
    ''' so this list is not stored in the user file.
    ''' </summary>
    Private mobjTeamList As cTeamList
    Private mflgUseHomeServer As Boolean = True
    Private mflgUseHomeTeam As Boolean = True
    Private mstrLastUsedTeam As String = ""
    Private mintLastUsedServer As Integer = 0
    ''' <summary>
    ''' Zero means no stored size. LoadXMLDoc overwrites these only with a positive value from the
    ''' document.
    ''' </summary>
    Private mintDialogWidth As Integer = 0
    Private mintDialogHeight As Integer = 0

    'Member Event Objects
    Public MustOverride Function Login(Optional ByRef pData As cActivationData = Nothing) As Boolean
    Public MustOverride Sub Logout()
    Public MustOverride Function ChangeLogin(Optional ByRef pData As cActivationData = Nothing) As cUser

    'The following event is used to alert the GUI that the current
    'user login has been changed.
    Public Event LoginChanged()

    ''' <summary>
    ''' Assigns through the ServerList and TeamList setters so both collections exist before any
    ''' load, save or ValidUser check. BuildUserFile reads mobjServerList.Count with no check for
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        ServerList = New cServerList
        TeamList = New cTeamList
    End Sub


    'Public properties.
    Public Property IsFaxFromCustomTextEnabled() As Boolean
        Get
            Return mflgIsFaxFromCustomTextEnabled
        End Get
        Set(ByVal value As Boolean)
            mflgIsFaxFromCustomTextEnabled = value
        End Set
    End Property

    Public Property FaxFromCustomText() As String
        Get
            Return mstrFaxFromCustomText
        End Get
        Set(ByVal value As String)
            mstrFaxFromCustomText = value
        End Set
    End Property

    Public Property IsPatientIndexingRequired() As Boolean
        Get
            Return mflgIsPatientIndexingRequired
        End Get
        Set(ByVal value As Boolean)
            mflgIsPatientIndexingRequired = value
        End Set
    End Property

    Public Property IsFaxCoversheetRequired() As Boolean
        Get
            Return mflgIsFaxCoversheetRequired
        End Get
        Set(ByVal value As Boolean)
            mflgIsFaxCoversheetRequired = value
        End Set
    End Property

    Public Property IsManualFaxEntryEnabled() As Boolean
        Get
            Return mflgIsManualFaxEntryEnabled
        End Get
        Set(ByVal value As Boolean)
            mflgIsManualFaxEntryEnabled = value
        End Set
    End Property

    Public Property IsFaxValidationRequired() As Boolean
        Get
            Return mflgIsFaxValidationRequired
        End Get
        Set(ByVal value As Boolean)
            mflgIsFaxValidationRequired = value
        End Set
    End Property

    Public Property CaptureDialogWidth() As Integer
        Get
            Return mintDialogWidth
        End Get
        Set(ByVal value As Integer)
            mintDialogWidth = value
        End Set
    End Property

    Public Property CaptureDialogHeight() As Integer
        Get
            Return mintDialogHeight
        End Get
        Set(ByVal value As Integer)
            mintDialogHeight = value
        End Set
    End Property

    Public Property LoggedIn() As Boolean
        Get
            Return mflgLoggedIn
        End Get
        Set(ByVal value As Boolean)
            mflgLoggedIn = value
        End Set
    End Property
    Public Property PayloadSource() As String
        Get
            Return mstrPayloadSource
        End Get
        Set(ByVal value As String)
            mstrPayloadSource = value
        End Set
    End Property

    Public Property PayloadType() As String
        Get
            Return mstrPayloadType
        End Get
        Set(ByVal value As String)
            mstrPayloadType = value
        End Set
    End Property

    Public Property SourceVersion() As String
        Get
            Return mstrSourceVersion
        End Get
        Set(ByVal value As String)
            mstrSourceVersion = value
        End Set
    End Property

    Public Property PayloadDate() As Date
        Get
            Return mdtPayloadDate
        End Get
        Set(ByVal value As Date)
            mdtPayloadDate = value
        End Set
    End Property

    Public Property LoginName() As String
        Get
            Return mstrLoginName
        End Get
        Set(ByVal value As String)
            mstrLoginName = value
        End Set
    End Property

    ''' <summary>
    ''' Cleared by Clear but not used by any method here. Save, BuildUserFile and Delete work from
    ''' UserFilePath, and LoadFile takes an explicit path.
    ''' </summary>
    Public Property UserFileName() As String
        Get
            UserFileName = mstrUserFileName
        End Get
        Set(ByVal value As String)
            mstrUserFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Full path of the user file. BuildUserFile writes to it, Delete removes it, and Save derives
    ''' its .temp path from it, so it must be set before any of them runs.
    ''' </summary>
    Public Property UserFilePath() As String
        Get
            UserFilePath = mstrUserFilePath
        End Get
        Set(ByVal value As String)
            mstrUserFilePath = value
        End Set
    End Property

    Public Property NoUserFile() As Boolean
        Get
            NoUserFile = mflgNoUserFile
        End Get
        Set(ByVal value As Boolean)
            mflgNoUserFile = value
        End Set
    End Property

    Public Property RHAID() As String
        Get
            RHAID = mstrRHAID
        End Get
        Set(ByVal value As String)
            mstrRHAID = value
        End Set
    End Property

    Public Property RHAName() As String
        Get
            Return mstrRHAName
        End Get
        Set(ByVal value As String)
            mstrRHAName = value
        End Set
    End Property

    ''' <summary>
    ''' VB's Or does not short-circuit, so the server count is always evaluated. Example: NoUserFile
    ''' False gives True whatever the count; NoUserFile True with 0 servers gives False, and with 2
    ''' servers gives True.
    ''' </summary>
    Public ReadOnly Property ValidUser() As Boolean
        Get
            'Return whether this is a valid user, where valid user means:
            ' (a) a User file exists, OR
            ' (b) a local User file with a valid Server defined.
            ValidUser = Not mflgNoUserFile Or mobjServerList.Count <> 0
        End Get
    End Property

    Public Property WSURL() As String
        Get
            WSURL = mstrWSURL
        End Get
        Set(ByVal value As String)
            mstrWSURL = value
        End Set
    End Property

    Public Property WSTimeout() As Integer
        Get
            WSTimeout = mintWSTimeout
        End Get
        Set(ByVal value As Integer)
            mintWSTimeout = value
        End Set
    End Property

    Public Property AllowFailover() As Boolean
        Get
            AllowFailover = mflgAllowFailover
        End Get
        Set(ByVal value As Boolean)
            mflgAllowFailover = value
        End Set
    End Property

    Public Property SalesDemo() As Boolean
        Get
            SalesDemo = mflgSalesDemo
        End Get
        Set(ByVal value As Boolean)
            mflgSalesDemo = value
        End Set
    End Property

    Public Property AllowHomeMode() As Boolean
        Get
            AllowHomeMode = mflgAllowHomeMode
        End Get
        Set(ByVal value As Boolean)
            mflgAllowHomeMode = value
        End Set
    End Property

    Public Property AllowExport() As Boolean
        Get
            AllowExport = mflgAllowExport
        End Get
        Set(ByVal value As Boolean)
            mflgAllowExport = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as Short. LoadXMLDoc treats any value below 100 here, or below 96 in YRes, as unset
    ''' and replaces the pair.
    ''' </summary>
    Public Property XRes() As Short
        Get
            XRes = mshtXRes
        End Get
        Set(ByVal value As Short)
            mshtXRes = value
        End Set
    End Property

    Public Property YRes() As Short
        Get
            YRes = mshtYRes
        End Get
        Set(ByVal value As Short)
            mshtYRes = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the value set by Update, or the result of Decrypt from LoadXMLDoc. BuildUserFile
    ''' passes it through Encrypt before writing, so the file never receives this field directly.
    ''' </summary>
    Public Property PassPhrase() As String
        Get
            PassPhrase = mstrPassPhrase
        End Get
        Set(ByVal value As String)
            mstrPassPhrase = value
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Active = mflgActive
        End Get
        Set(ByVal value As Boolean)
            mflgActive = value
        End Set
    End Property

    Public Property ServerList() As cServerList
        Get
            ServerList = mobjServerList
        End Get
        Set(ByVal value As cServerList)
            mobjServerList = value
        End Set
    End Property

    Public Property TeamList() As cTeamList
        Get
            TeamList = mobjTeamList
        End Get
        Set(ByVal value As cTeamList)
            mobjTeamList = value
        End Set
    End Property

    Public Property UseHomeServer() As Boolean
        Get
            UseHomeServer = mflgUseHomeServer
        End Get
        Set(ByVal value As Boolean)
            mflgUseHomeServer = value
        End Set
    End Property

    Public Property UseHomeTeam() As Boolean
        Get
            UseHomeTeam = mflgUseHomeTeam
        End Get
        Set(ByVal value As Boolean)
            mflgUseHomeTeam = value
        End Set
    End Property

    Public Property LastUsedServer() As Integer
        Get
            LastUsedServer = mintLastUsedServer
        End Get
        Set(ByVal value As Integer)
            mintLastUsedServer = value
        End Set
    End Property

    Public Property LastUsedTeam() As String
        Get
            LastUsedTeam = mstrLastUsedTeam
        End Get
        Set(ByVal value As String)
            mstrLastUsedTeam = value
        End Set
    End Property

    ''' <summary>
    ''' Code outside the class cannot raise LoginChanged itself, so it calls this public method to
    ''' notify the event's handlers.
    ''' </summary>
    Public Sub ChangedLogin()
        'Raise the event that the login has been changed.
        RaiseEvent LoginChanged()
    End Sub

    ''' <summary>
    ''' Resets only identity, passphrase, the two collections, the file name and path, the logged-in
    ''' state and the resolutions. WSURL, the feature flags, the dialog sizes and the payload header
    ''' keep their current values. New lists are assigned rather than emptied, so a caller still
    ''' holding the old list keeps its old contents.
    ''' </summary>
    Public Sub Clear()
        'Reset all of this object's current values.
        mstrLoginName = ""
        mstrRHAID = ""
        mstrRHAName = ""
        mstrPassPhrase = ""
        mobjServerList = New cServerList
        mobjTeamList = New cTeamList
        mstrUserFileName = ""
        mstrUserFilePath = ""
        mflgLoggedIn = False
        mshtXRes = 200
        mshtYRes = 200
    End Sub

    ''' <summary>
    ''' Sends the activation request through ActivateUser and maps the result to one of three
    ''' outcomes. Cancelled is logged and returns False; not activated shows the returned message
    ''' and returns False; activated stores the returned user data, saves it, records home mode and
    ''' returns True. LoggedIn is set in every branch before returning.
    ''' </summary>
    Public Function ActivateAccount(ByRef pActData As cActivationData) As Boolean
        Dim objActData As cActivationData
        Dim strLoginName As String

        ' The desktop user name is the default login name stored with the profile. In communal
        ' mode it is replaced below by the RHAID from the activation data.
        strLoginName = SystemInformation.UserName

        objActData = ActivateUser(pActData)

        If objActData.Cancelled Then
            'The user cancelled the request. No assumptions.
            gobjLog.WriteEntry(Logger.fcLogEntryTypes.Information, "User cancelled account activation.")

            ' LoggedIn is cleared in both failure branches, so a cancelled or rejected activation
            ' leaves no earlier session marked as logged in.
            LoggedIn = False
            Return False

        ElseIf Not objActData.Activated Then

            'The account has not been activated. This could be a big problem.
            'If the user has not already been troubled with the account activation
            'failure notice then show them one now.
            LoggedIn = False
            MessageBox.Show(objActData.Message, "GaltaTec")
            Return False
        Else
            LoggedIn = True

            ' In communal mode the RHAID supplied with the activation request becomes the login
            ' name passed to Update, in place of the desktop user name.
            If gobjSettings.CommunalMode = True Then strLoginName = pActData.RHAID
            ' Loads the user payload returned by activation, overlays the chosen login name and
            ' the supplied password, and writes the user file through Save because pSaveToFile is
            ' True.
            Update(objActData.UserData, strLoginName, pActData.Password, True)

            ' Home mode is taken from the request data rather than from the returned payload. It
            ' is saved to the application settings after the user file has been written.
            gobjSettings.HomeMode = pActData.HomeMode
            gobjSettings.Save()

            MessageBox.Show("Your GaltaTec account has been activated.", "GaltaTec")
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns False without changing this object when the file is missing or cannot be parsed as
    ''' XML; otherwise the result comes from LoadXMLDoc. Passing pRetainLocalSettings False means
    ''' the resolutions are always taken from the file.
    ''' </summary>
    Public Function LoadFile(ByVal pFilePath As String) As Boolean
        'Reset all of this Site's current values and load this Site object
        'with the values from the specified input XML file.
        Dim doc As Xml.XmlDocument


        If Not File.Exists(pFilePath) Then Return False

        'Reset this object's current values.
        Try
            doc = New Xml.XmlDocument
            doc.Load(pFilePath)

        Catch ex As Exception
            Return False
        End Try
        ' This point is reached only after a successful parse, so LoadXMLDoc always receives a
        ' fully loaded document from here.
        Return LoadXMLDoc(doc, False)


    End Function

    ''' <summary>
    ''' Used for payloads received as strings, for example by Update. It passes pRetainLocalSettings
    ''' True, so the current XRes and YRes survive unless either one is below its minimum.
    ''' </summary>
    Public Function LoadXML(ByVal pXMLString As String) As Boolean
        'Load this Site object with the XML data in the specified string.
        Dim doc As Xml.XmlDocument
        Dim flgOK As Boolean

        ' An empty string returns False before any parsing. The argument must not be Nothing,
        ' because this Length check sits outside the Try.
        If pXMLString.Length = 0 Then Return False

        Try
            doc = New Xml.XmlDocument
            doc.LoadXml(pXMLString)

        Catch ex As Exception
            Return False
        End Try
        flgOK = LoadXMLDoc(doc, True)
        Return flgOK
    End Function

    ''' <summary>
    ''' Renames any existing user file to the same path plus .temp, rebuilds the file from scratch,
    ''' and judges success by whether a file exists at the path afterwards, not by BuildUserFile's
    ''' return value. Example: user.xml is moved to user.xml.temp, a new user.xml is written, and
    ''' user.xml.temp is deleted. If no new file appears, False is returned and the earlier contents
    ''' remain in the .temp file.
    ''' </summary>
    Public Function Save() As Boolean

        Dim strTempFile As String = mstrUserFilePath & ".temp"

        ' Moving the old file away means the writer starts a new file. If the write fails before
        ' the file is created, the earlier contents remain under the .temp name.
        If System.IO.File.Exists(mstrUserFilePath) Then
            'Temp Approach
            System.IO.File.Move(mstrUserFilePath, strTempFile)
        End If

        ' Any exception inside the write is logged there and not rethrown, so this call returns
        ' normally and the existence check below decides the result.
        BuildUserFile()

        If System.IO.File.Exists(mstrUserFilePath) Then
            Debug.WriteLine("User file exists; " & mstrUserFilePath)
            If System.IO.File.Exists(strTempFile) Then System.IO.File.Delete(strTempFile)
            Return True
        Else
            Debug.WriteLine("User file does not exist.")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns False if pXMLData is not well-formed or if LoadXML fails. After a successful load,
    ''' the given login name and password replace the loaded ones, because LoadXMLDoc keeps an
    ''' existing login name and decrypts any stored passphrase. With pSaveToFile True the result is
    ''' Save's result; otherwise it is True.
    ''' </summary>
    Public Function Update(ByVal pXMLData As String, ByVal pLoginName As String, ByVal pPassword As String, _
      ByVal pSaveToFile As Boolean) As Boolean
        'Update this User object with the specified data, then write out
        'the data to the User XML file.


        Dim doc As Xml.XmlDocument
        Dim strNewRHAID As String = ""

        ' This first parse rejects malformed data before LoadXML changes any field. LoadXML then
        ' parses the same string again for the actual load.
        Try
            doc = New Xml.XmlDocument
            doc.LoadXml(pXMLData)

        Catch ex As Exception
            Return False
        End Try

        strNewRHAID = Utilities.GetElementValue(doc, PATH_RHAID)

        'just let it ride.    
        Try
            ' An exception from loading or saving is caught below, and the function then ends
            ' without a Return, which yields False.
            If LoadXML(pXMLData) Then
                LoginName = pLoginName
                PassPhrase = pPassword
                If pSaveToFile Then
                    ' Save's result becomes Update's result. A failed write reports False even
                    ' though the in-memory object has already been updated.
                    Return Save()
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' On Error Resume Next swallows any exception from File.Delete, for example one caused by an
    ''' empty path, so Delete never reports a failure to its caller.
    ''' </summary>
    Public Sub Delete()
        'Remove this User's file from storage.
        On Error Resume Next
        File.Delete(mstrUserFilePath)
    End Sub

    ''' <summary>
    ''' Writes the profile to UserFilePath as UTF-8 XML, replacing any file there. The output is a
    ''' Payload root with header elements, then a User element with the settings and a ServerList
    ''' with one Server element per entry. Each Server holds its scalar fields followed by ten
    ''' containers in a fixed order, and every container is written even when its list is empty.
    ''' Exceptions go to the log and are not rethrown.
    ''' </summary>
    Private Function BuildUserFile() As Boolean
        'Build a User file from the current instance.

        Dim xw As Xml.XmlTextWriter
        Dim intServer, intDestCode, intFaxRecip, intCustomField, intField, intTeam As Integer
        Dim intNotifyRecip, intSecGroupRecip, intCSNote, intBlackList As Integer

        Dim objServer As cServer
        Dim objNotifyRecip As cNotifyRecip
        Dim objNotifySecGroupRecip As cNotifyRecip
        Dim objTeam As cTeam
        Dim objFaxRecip As cFaxRecip
        Dim objDestCode As cDestCode
        Dim objCustomField As cCustomField
        Dim objStandardField As cStandardField
        Dim objCSNote As cNote
        Dim objBlackList As cBlackListNumber

        Try
            xw = New Xml.XmlTextWriter(mstrUserFilePath, System.Text.Encoding.UTF8)
            ' WriteStartDocument(True) writes the XML declaration marked standalone. The
            ' WriteWhitespace calls add only line breaks, and XmlDocument's default loading, as
            ' used by LoadFile and Update, drops whitespace-only nodes like these, so they do not
            ' become extra child nodes on reload.
            xw.WriteStartDocument(True)
            xw.WriteWhitespace(vbCrLf)

            xw.WriteStartElement(ELEMENT_PAYLOAD)
            xw.WriteWhitespace(vbCrLf)
            ' An empty source is never written. It falls back to the same literal that initializes
            ' mstrPayloadSource.
            If mstrPayloadSource.Length = 0 Then
                xw.WriteElementString(ELEMENT_PAYLOADSOURCE, "SkateClient")
            Else
                xw.WriteElementString(ELEMENT_PAYLOADSOURCE, mstrPayloadSource)
            End If
            xw.WriteWhitespace(vbCrLf)
            ' Always this fixed literal, whatever PayloadType currently holds.
            xw.WriteElementString(ELEMENT_PAYLOADTYPE, "UserPackage")
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_SOURCEVERSION, Application.ProductVersion.ToString)
            xw.WriteWhitespace(vbCrLf)
            ' Example: a date of year 1999, or Date's default of year 1, is replaced by Now. Both
            ' branches use the current culture's date format, which is also the format IsDate and
            ' CDate expect when LoadXMLDoc reads it back.
            If mdtPayloadDate.Year < 2000 Then
                xw.WriteElementString(ELEMENT_PAYLOADDATE, Now.ToString)
            Else
                xw.WriteElementString(ELEMENT_PAYLOADDATE, mdtPayloadDate.ToString)
            End If
            xw.WriteWhitespace(vbCrLf)
            xw.WriteStartElement(ELEMENT_USER)
            xw.WriteWhitespace(vbCrLf)
            ' LoginName is written as plain text. LoadXMLDoc uses it only when the object has no
            ' login name yet.
            xw.WriteElementString(ELEMENT_LOGINNAME, LoginName)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_RHAID, RHAID)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_RHANAME, RHAName)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_WSURL, WSURL)
            xw.WriteWhitespace(vbCrLf)
            ' Written for completeness, but LoadXMLDoc resets the timeout to 15000 and does not
            ' read this element back.
            xw.WriteElementString(ELEMENT_WSTIMEOUT, WSTimeout.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_ALLOWFAILOVER, AllowFailover.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_SALESDEMO, SalesDemo.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_ALLOWHOMEMODE, AllowHomeMode.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_ALLOWEXPORT, AllowExport.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_XRES, XRes.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_YRES, YRes.ToString)
            xw.WriteWhitespace(vbCrLf)
            ' Only Encrypt's output reaches the file. LoadXMLDoc passes a non-empty stored value
            ' to Decrypt.
            xw.WriteElementString(ELEMENT_PASSPHRASE, Encrypt(PassPhrase))
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_ACTIVE, Active.ToString)
            xw.WriteWhitespace(vbCrLf)

            xw.WriteElementString(ELEMENT_ISFAXFROMCUSTOMTEXTENABLED, IsFaxFromCustomTextEnabled.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_FAXFROMCUSTOMTEXT, FaxFromCustomText)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_ISPATIENTINDEXINGREQUIRED, IsPatientIndexingRequired.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_ISFAXCOVERSHEETREQUIRED, IsFaxCoversheetRequired.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_ISMANUALFAXENTRYENABLED, IsManualFaxEntryEnabled.ToString)
            xw.WriteWhitespace(vbCrLf)
            xw.WriteElementString(ELEMENT_ISFAXVALIDATIONREQUIRED, IsFaxValidationRequired.ToString)
            xw.WriteWhitespace(vbCrLf)
            'Save the Use HomeServer value with the user profile.
            xw.WriteElementString(ELEMENT_USEHOMESERVER, UseHomeServer.ToString)
            xw.WriteWhitespace(vbCrLf)
            'Save the Use HomeTeam value with the user profile.
            xw.WriteElementString(ELEMENT_USEHOMETEAM, UseHomeTeam.ToString)
            xw.WriteWhitespace(vbCrLf)
            'Save the Last Used Server value with the user profile.
            xw.WriteElementString(ELEMENT_LASTUSEDSERVER, LastUsedServer.ToString)
            xw.WriteWhitespace(vbCrLf)
            'Save the Last Used Team value with the user profile.
            xw.WriteElementString(ELEMENT_LASTUSEDTEAM, LastUsedTeam)
            xw.WriteWhitespace(vbCrLf)


            ' These sit directly inside User like the other settings. LoadXMLDoc finds them by
            ' absolute path, so their position here does not matter.
            xw.WriteElementString(ELEMENT_CAPTUREDIALOGHEIGHT, CaptureDialogHeight.ToString)
            xw.WriteElementString(ELEMENT_CAPTUREDIALOGWIDTH, CaptureDialogWidth.ToString)

            'Save each Server.
            xw.WriteStartElement(ELEMENT_SERVERLIST)
            xw.WriteWhitespace(vbCrLf)
            If mobjServerList.Count > 0 Then
                For intServer = 0 To mobjServerList.Count - 1

                    ' Servers are written in list order. On load they are added back in document
                    ' order, so the order is preserved.
                    objServer = mobjServerList.Item(intServer)

                    'Save this Server.
                    xw.WriteStartElement(ELEMENT_SERVER)
                    xw.WriteWhitespace(vbCrLf)
                    ' These six scalars must stay in this order: LoadXMLDoc reads them by child
                    ' index, 0 for ServerName through 5 for FaxCertEquipped.
                    xw.WriteElementString(ELEMENT_SERVERNAME, objServer.ServerName)
                    xw.WriteWhitespace(vbCrLf)
                    xw.WriteElementString(ELEMENT_SERVERID, objServer.ServerID.ToString)
                    xw.WriteWhitespace(vbCrLf)
                    xw.WriteElementString(ELEMENT_MACHINENAME, objServer.MachineName)
                    xw.WriteWhitespace(vbCrLf)
                    xw.WriteElementString(ELEMENT_UPLOADDIR, objServer.UploadDir)
                    xw.WriteWhitespace(vbCrLf)
                    xw.WriteElementString(ELEMENT_ISDEFAULT, objServer.IsDefault.ToString)
                    xw.WriteWhitespace(vbCrLf)
                    xw.WriteElementString(ELEMENT_FAXCERTEQUIPPED, objServer.FaxCertEquipped.ToString)
                    xw.WriteWhitespace(vbCrLf)


                    'Save the DestCodes.
                    xw.WriteStartElement(ELEMENT_DESTCODES)
                    xw.WriteWhitespace(vbCrLf)
                    ' Each destination code is written as CodeID then CodeDesc, which LoadXMLDoc
                    ' reads as children 0 and 1.
                    If objServer.DestinationCodes.Count > 0 Then
                        For intDestCode = 0 To objServer.DestinationCodes.Count - 1

                            objDestCode = objServer.DestinationCodes.Item(intDestCode)

                            'Save this DestCode.
                            xw.WriteStartElement(ELEMENT_DESTCODE)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_DESTCODEID, objDestCode.DestinationCode.ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_DESTCODEDESC, objDestCode.Description)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)

                        Next intDestCode
                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                    'Save the Fax Recipients.
                    xw.WriteStartElement(ELEMENT_FAXRECIPS)
                    xw.WriteWhitespace(vbCrLf)
                    ' Recipients are written as DialID, GroupName, PhoneNum and RecipName, which
                    ' LoadXMLDoc reads as children 0 to 3.
                    If objServer.FaxRecipients.Count > 0 Then
                        For intFaxRecip = 0 To objServer.FaxRecipients.Count - 1

                            objFaxRecip = objServer.FaxRecipients.Item(intFaxRecip)

                            'Save this Fax Recipient.
                            xw.WriteStartElement(ELEMENT_FAXRECIP)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FAXRECIPDIALID, objFaxRecip.DialID.ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FAXRECIPGROUPNAME, objFaxRecip.GroupName)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FAXRECIPPHONENUM, objFaxRecip.PhoneNumber)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FAXRECIPNAME, objFaxRecip.RecipientName)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)

                        Next intFaxRecip
                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                    'Save the Favorite Fax Recipients.
                    xw.WriteStartElement(ELEMENT_FAXFAVORITES)
                    xw.WriteWhitespace(vbCrLf)
                    If objServer.FaxFavorites.Count > 0 Then
                        For intFaxRecip = 0 To objServer.FaxFavorites.Count - 1

                            ' Favorites use the same four child elements as ordinary recipients,
                            ' so the same reading code on load handles both lists; only the
                            ' element names FaxFavorites and FaxFavorite differ.
                            objFaxRecip = objServer.FaxFavorites.Item(intFaxRecip)

                            'Save this Fax Recipient.
                            xw.WriteStartElement(ELEMENT_FAXFAVORITE)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FAXRECIPDIALID, objFaxRecip.DialID.ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FAXRECIPGROUPNAME, objFaxRecip.GroupName)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FAXRECIPPHONENUM, objFaxRecip.PhoneNumber)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FAXRECIPNAME, objFaxRecip.RecipientName)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)

                        Next
                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                    'Save the Coversheet Notes
                    xw.WriteStartElement(ELEMENT_CSNOTES)
                    xw.WriteWhitespace(vbCrLf)
                    If objServer.CoversheetNotes.Count > 0 Then
                        For intCSNote = 0 To objServer.CoversheetNotes.Count - 1

                            objCSNote = objServer.CoversheetNotes.Item(intCSNote)

                            'Save this Note.
                            xw.WriteStartElement(ELEMENT_CSNOTE)
                            xw.WriteWhitespace(vbCrLf)
                            ' The note ID is written with ToString and read back with New Guid, so
                            ' it must stay in a form the Guid constructor accepts, or the whole
                            ' load fails.
                            xw.WriteElementString(ELEMENT_CSNOTEID, objCSNote.NoteID.ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_CSNOTETYPEID, objCSNote.NoteTypeID.ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_CSNOTEUSERID, objCSNote.UserID)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_CSNOTESUBJECT, objCSNote.Subject)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_CSNOTEBODY, objCSNote.Body)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)
                        Next
                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                    'Save the TeamList
                    xw.WriteStartElement(ELEMENT_TEAMLIST)
                    xw.WriteWhitespace(vbCrLf)
                    If objServer.TeamList.Count > 0 Then
                        For intTeam = 0 To objServer.TeamList.Count - 1
                            ' Team children are written in the order TeamID, description,
                            ' hospital, department, server ID, fax certification and default flag,
                            ' matching LoadXMLDoc's indexes 0 to 6.
                            objTeam = objServer.TeamList.Item(intTeam)
                            'Save this Team.
                            xw.WriteStartElement(ELEMENT_TEAM)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_TEAMID, objTeam.TeamID)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_TEAMDESCRIPTION, objTeam.Description)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_TEAMHOSPITAL, objTeam.Hospital)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_TEAMDEPARTMENT, objTeam.Department)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_TEAMSERVERID, objTeam.ServerID.ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_TEAMFAXCERTEQUIPPED, objTeam.FaxCertEquipped.ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_ISDEFAULTTEAM, objTeam.IsDefault.ToString)
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)

                        Next
                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                    'Save the NotifyList.
                    xw.WriteStartElement(ELEMENT_NOTIFYLIST)
                    xw.WriteWhitespace(vbCrLf)
                    If objServer.NotificationList.Count > 0 Then
                        For intNotifyRecip = 0 To objServer.NotificationList.Count - 1

                            objNotifyRecip = objServer.NotificationList.Item(intNotifyRecip)

                            'Save this Notice Recipient.
                            xw.WriteStartElement(ELEMENT_NOTIFYRECIP)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_NOTIFYRECIPID, objNotifyRecip.RecipientID)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_NOTIFYRECIPNAME, objNotifyRecip.RecipientName)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_NOTIFYRECIPTYPE, objNotifyRecip.RecipientType)
                            xw.WriteWhitespace(vbCrLf)

                            'Add the Secondary Notification details.
                            xw.WriteStartElement(ELEMENT_NOTIFYRECIPSECGROUP)
                            xw.WriteWhitespace(vbCrLf)
                            ' ToUpper makes the test case-insensitive: a type of "s" or "S" writes
                            ' its secondary group. Any other type still gets an empty SecGroup
                            ' element.
                            If objNotifyRecip.RecipientType.ToUpper = "S" Then
                                If objNotifyRecip.SecGroup.Count > 0 Then
                                    For intSecGroupRecip = 0 To objNotifyRecip.SecGroup.Count - 1

                                        objNotifySecGroupRecip = objNotifyRecip.SecGroup.Item(intSecGroupRecip)

                                        'Save this Notice Recipient.
                                        xw.WriteStartElement(ELEMENT_NOTIFYRECIP)
                                        xw.WriteWhitespace(vbCrLf)
                                        xw.WriteElementString(ELEMENT_NOTIFYRECIPID, objNotifySecGroupRecip.RecipientID)
                                        xw.WriteWhitespace(vbCrLf)
                                        xw.WriteElementString(ELEMENT_NOTIFYRECIPNAME, objNotifySecGroupRecip.RecipientName)
                                        xw.WriteWhitespace(vbCrLf)
                                        xw.WriteElementString(ELEMENT_NOTIFYRECIPTYPE, objNotifySecGroupRecip.RecipientType)
                                        xw.WriteEndElement()
                                        xw.WriteWhitespace(vbCrLf)

                                    Next
                                End If
                            End If
                            ' Closes the SecGroup element. The next WriteEndElement closes this
                            ' NotifyRecip, which keeps the SecGroup/NotifyRecip path relative to
                            ' its parent recipient.
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)

                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)

                        Next
                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                    'Save the PayerList.
                    xw.WriteStartElement(ELEMENT_PAYERLIST)
                    xw.WriteWhitespace(vbCrLf)
                    If objServer.PayerList.Count > 0 Then
                        For intNotifyRecip = 0 To objServer.PayerList.Count - 1

                            'Save this Payer.
                            xw.WriteStartElement(ELEMENT_PAYER)
                            xw.WriteWhitespace(vbCrLf)
                            ' Each payer is only a name string, so the list item is written
                            ' directly as PayerName, with no object in between.
                            xw.WriteElementString(ELEMENT_PAYERNAME, objServer.PayerList.Item(intNotifyRecip))
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)
                        Next
                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                    'Save the Custom Fields.
                    xw.WriteStartElement(ELEMENT_CUSTOMFIELDS)
                    xw.WriteWhitespace(vbCrLf)
                    If objServer.CustomFields.Count > 0 Then
                        For intCustomField = 0 To objServer.CustomFields.Count - 1

                            objCustomField = objServer.CustomFields.Item(intCustomField)

                            'Save this Custom Field.
                            xw.WriteStartElement(ELEMENT_CUSTOMFIELD)
                            xw.WriteWhitespace(vbCrLf)
                            ' Custom field children are written in the order FieldID, FieldType,
                            ' FieldName, DefaultValue, Required, ActualValue, matching
                            ' LoadXMLDoc's indexes 0 to 5. The FieldValueItems container follows
                            ' them.
                            xw.WriteElementString(ELEMENT_FIELDID, objCustomField.FieldID.ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FIELDTYPE, objCustomField.FieldType)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_FIELDNAME, objCustomField.FieldName)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_DEFAULTVALUE, objCustomField.DefaultValue)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_REQUIRED, objCustomField.Required.ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_ACTUALVALUE, objCustomField.ActualValue)
                            xw.WriteWhitespace(vbCrLf)

                            'Save each CustomFieldValues
                            xw.WriteStartElement(ELEMENT_FIELDVALUEITEMS)
                            xw.WriteWhitespace(vbCrLf)
                            If objCustomField.CustomFieldValues.Count > 0 Then
                                For intField = 0 To objCustomField.CustomFieldValues.Count - 1
                                    xw.WriteStartElement(ELEMENT_FIELDVALUEITEM)
                                    xw.WriteWhitespace(vbCrLf)
                                    xw.WriteElementString(ELEMENT_FIELDVALUE, objCustomField.CustomFieldValues.Item(intField))
                                    xw.WriteEndElement()
                                    xw.WriteWhitespace(vbCrLf)
                                Next intField
                            End If
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)

                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)

                        Next intCustomField

                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)


                    'Save the Standard Fields.
                    xw.WriteStartElement(ELEMENT_STANDARDFIELDS)
                    xw.WriteWhitespace(vbCrLf)
                    If objServer.StandardFields.Count > 0 Then
                        For intCustomField = 0 To objServer.StandardFields.Count - 1

                            objStandardField = objServer.StandardFields.Item(intCustomField)

                            'Save this Custom Field.
                            xw.WriteStartElement(ELEMENT_STANDARDFIELD)
                            xw.WriteWhitespace(vbCrLf)
                            ' CInt writes the enum's numeric value rather than its member name,
                            ' for example "3" instead of a name. LoadXMLDoc converts that number
                            ' back with CType.
                            xw.WriteElementString(ELEMENT_STANDARDFIELDID, CInt(objStandardField.FieldID).ToString)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteElementString(ELEMENT_STANDARDFIELDREQUIRED, objStandardField.IsRequired.ToString)
                            xw.WriteElementString(ELEMENT_STANDARDFIELDDESCRIPTION, objStandardField.Description)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)
                        Next intCustomField
                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                    'Save the Black List.
                    xw.WriteStartElement(ELEMENT_BLACKLIST)
                    xw.WriteWhitespace(vbCrLf)
                    If objServer.BlackList.Count > 0 Then
                        For intBlackList = 0 To objServer.BlackList.Count - 1

                            objBlackList = objServer.BlackList.Item(intBlackList)

                            'Save this number.
                            xw.WriteStartElement(ELEMENT_BLACKLISTNUMBER)
                            xw.WriteWhitespace(vbCrLf)
                            ' Each blacklisted number is wrapped in its own BlackListNumber
                            ' element, which LoadXMLDoc selects through PATH_BLACKLISTNUMBER.
                            xw.WriteElementString(ELEMENT_NUMBER, objBlackList.FaxNumber)
                            xw.WriteWhitespace(vbCrLf)
                            xw.WriteEndElement()
                            xw.WriteWhitespace(vbCrLf)

                        Next
                    End If
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                    'Close out this Server.
                    xw.WriteEndElement()
                    xw.WriteWhitespace(vbCrLf)

                Next
            End If
            'Close out the Server's.
            xw.WriteEndElement()
            xw.WriteWhitespace(vbCrLf)

            'Close the Payload.
            xw.WriteEndElement()
            xw.WriteWhitespace(vbCrLf)

            ' The WriteEndElement just above closes User. WriteEndDocument then closes any
            ' elements still open, here the Payload root.
            xw.WriteEndDocument()
            xw.Flush()
            xw.Close()

        Catch ex As Exception
            ' The exception is logged and swallowed. Save notices the failure only when no file
            ' exists at the path.
            gobjLog.WriteEntry(ex)
        End Try


    End Function

    ''' <summary>
    ''' Overwrites the header, user settings and server list from pDoc. Returns True only if every
    ''' step completes; any exception is logged and gives False, possibly after some fields have
    ''' already changed. Some values keep their current setting when the document lacks them: the
    ''' login name, WSURL, a non-date PayloadDate, the passphrase, the dialog sizes, and the
    ''' resolutions when pRetainLocalSettings is True.
    ''' </summary>
    Private Function LoadXMLDoc(ByRef pDoc As Xml.XmlDocument, ByVal pRetainLocalSettings As Boolean) As Boolean
        'Reset this Site object and load it from the given XMLDoc object.
        Dim strValue As String
        Dim xnl As Xml.XmlNodeList
        Dim xn As Xml.XmlNode
        Dim objServer As cServer
        Dim strServerName As String = ""
        Dim intServerID As Integer = 0
        Dim strMachineName As String = ""
        Dim strUploadDir As String = ""
        Dim flgIsDefault As Boolean = False
        Dim flgFaxCertEquipped As Boolean = False

        Dim xnlTeam As Xml.XmlNodeList
        Dim xnTeam As Xml.XmlNode
        Dim strTeamId As String = ""
        Dim strTeamDescription As String = ""
        Dim strTeamHospital As String = ""
        Dim strTeamDepartment As String = ""
        Dim intTeamServerID As Integer = 0
        Dim flgFaxCertEquippedTeam As Boolean = False
        Dim flgIsDefaultTeam As Boolean = False

        Dim xnlNotifyRecips As Xml.XmlNodeList
        Dim xnNotifyRecip As Xml.XmlNode
        Dim xnlSecGrpRecips As Xml.XmlNodeList
        Dim xnSecGrpRecip As Xml.XmlNode
        Dim strRecipId As String = ""
        Dim strRecipName As String = ""
        Dim strRecipType As String = ""
        Dim objNotifyRecip As cNotifyRecip

        Dim xnlPayers As Xml.XmlNodeList
        Dim xnPayer As Xml.XmlNode
        Dim strInvolvedPayer As String = ""

        Dim xnlCustomFields As Xml.XmlNodeList
        Dim xnCustomField As Xml.XmlNode
        Dim objCustomField As cCustomField

        Dim xnlStandardFields As Xml.XmlNodeList
        Dim xnStandardField As Xml.XmlNode
        Dim objStandardField As cStandardField

        Dim xnlValues As Xml.XmlNodeList
        Dim xnValue As Xml.XmlNode
        Dim strFieldValue As String = ""

        Dim xnlDestCodes As Xml.XmlNodeList
        Dim xnDestCode As Xml.XmlNode
        Dim intDestCode As Integer = 0
        Dim strDescription As String = ""

        Dim xnlFaxRecips As Xml.XmlNodeList
        Dim xnFaxRecip As Xml.XmlNode
        Dim lngFaxDialID As Integer = 0
        Dim strGroupName As String = ""
        Dim strPhoneNum As String = ""
        Dim strRecipName2 As String = ""

        Dim xnlCoversheetNotes As Xml.XmlNodeList
        Dim xnCoversheetNote As Xml.XmlNode
        Dim oShortGUID As System.Guid
        Dim lngCSNoteID As Integer = 0
        Dim strNoteUserID As String = ""
        Dim strNoteSubject As String = ""
        Dim strNoteBody As String = ""

        Dim xnlBlackList As Xml.XmlNodeList
        Dim xnBlackList As Xml.XmlNode

        Dim intDialogWidth As Integer = 0
        Dim intDialogHeight As Integer = 0

        If pDoc Is Nothing Then Return False

        Try
            'First, set up the properties from the Payload section.
            mstrPayloadSource = Utilities.GetElementValue(pDoc, PATH_PAYLOADSOURCE)
            mstrPayloadType = Utilities.GetElementValue(pDoc, PATH_PAYLOADTYPE)
            mstrSourceVersion = Utilities.GetElementValue(pDoc, PATH_SOURCEVERSION)
            strValue = Utilities.GetElementValue(pDoc, PATH_PAYLOADDATE)
            If IsDate(strValue) Then mdtPayloadDate = CDate(strValue)

            'Now set the User section items.
            If String.IsNullOrEmpty(mstrLoginName) Then mstrLoginName = Utilities.GetElementValue(pDoc, PATH_LOGINNAME)
            mstrRHAID = Utilities.GetElementValue(pDoc, PATH_RHAID)
            mstrRHAName = Utilities.GetElementValue(pDoc, PATH_RHANAME)
            strValue = Utilities.GetElementValue(pDoc, PATH_WSURL)
            ' An empty stored URL keeps the current WSURL rather than blanking it.
            If strValue.Length > 0 Then mstrWSURL = strValue
            mintWSTimeout = 15000
            ' Each flag below follows the same pattern: an empty value picks a fixed default,
            ' otherwise StringToBool decides. AllowFailover defaults to True; SalesDemo,
            ' AllowHomeMode and AllowExport default to False.
            strValue = Utilities.GetElementValue(pDoc, PATH_ALLOWFAILOVER)
            If strValue.Length = 0 Then
                mflgAllowFailover = True
            Else
                mflgAllowFailover = Utilities.StringToBool(strValue)
            End If
            strValue = Utilities.GetElementValue(pDoc, PATH_SALESDEMO)
            If strValue.Length = 0 Then
                mflgSalesDemo = False
            Else
                mflgSalesDemo = Utilities.StringToBool(strValue)
            End If
            strValue = Utilities.GetElementValue(pDoc, PATH_ALLOWHOMEMODE)
            If strValue.Length = 0 Then
                mflgAllowHomeMode = False
            Else
                mflgAllowHomeMode = Utilities.StringToBool(strValue)
            End If
            strValue = Utilities.GetElementValue(pDoc, PATH_ALLOWEXPORT)
            If strValue.Length = 0 Then
                mflgAllowExport = False
            Else
                mflgAllowExport = Utilities.StringToBool(strValue)
            End If
            ' Example: with pRetainLocalSettings True and a current 300 by 300, nothing is read.
            ' With 150 by 90, the 90 is below 96, so both values are read. If the document gives
            ' 300 and an empty YRes, the pair is then reset to 200 by 200.
            If pRetainLocalSettings = False Or mshtXRes < 100 Or mshtYRes < 96 Then
                strValue = Utilities.GetElementValue(pDoc, PATH_XRES)
                mshtXRes = Utilities.StringToShort(strValue)
                strValue = Utilities.GetElementValue(pDoc, PATH_YRES)
                mshtYRes = Utilities.StringToShort(strValue)
                'When no values are given for XRes or YRes from the package, then obviously no value has been saved
                'in the user profile. Typically this is the first time the user logs-in normally, or after an account 
                'reactivation. Set the resolutions to the recommended minimum for this condition.
                If mshtXRes < 100 Or mshtYRes < 96 Then
                    mshtXRes = 200
                    mshtYRes = 200
                End If
            End If
            strValue = Utilities.GetElementValue(pDoc, PATH_PASSPHRASE)
            ' An empty stored passphrase leaves the current one, so the value set by Update or an
            ' earlier load is not cleared.
            If strValue.Length > 0 Then mstrPassPhrase = Decrypt(strValue)
            ' A missing Active element counts as active, unlike the field's initial value of
            ' False.
            strValue = Utilities.GetElementValue(pDoc, PATH_ACTIVE)
            If strValue.Length = 0 Then
                mflgActive = True
            Else
                mflgActive = Utilities.StringToBool(strValue)
            End If
            strValue = Utilities.GetElementValue(pDoc, PATH_ISFAXFROMCUSTOMTEXTENABLED)
            If strValue.Length = 0 Then
                mflgIsFaxFromCustomTextEnabled = False
            Else
                mflgIsFaxFromCustomTextEnabled = Utilities.StringToBool(strValue)
            End If

            'CustomFaxText value is not checked for empty null value from package.
            mstrFaxFromCustomText = Utilities.GetElementValue(pDoc, PATH_FAXFROMCUSTOMTEXT)

            strValue = Utilities.GetElementValue(pDoc, PATH_ISPATIENTINDEXINGREQUIRED)
            If strValue.Length = 0 Then
                mflgIsPatientIndexingRequired = False
            Else
                mflgIsPatientIndexingRequired = Utilities.StringToBool(strValue)
            End If

            strValue = Utilities.GetElementValue(pDoc, PATH_ISFAXCOVERSHEETREQUIRED)
            If strValue.Length = 0 Then
                mflgIsFaxCoversheetRequired = False
            Else
                mflgIsFaxCoversheetRequired = Utilities.StringToBool(strValue)
            End If

            ' An empty value means validation is not required. A missing IsManualFaxEntryEnabled
            ' below defaults to enabled.
            strValue = Utilities.GetElementValue(pDoc, PATH_ISFAXVALIDATIONREQUIRED)
            If strValue.Length = 0 Then
                IsFaxValidationRequired = False
            Else
                mflgIsFaxValidationRequired = Utilities.StringToBool(strValue)
            End If

            strValue = Utilities.GetElementValue(pDoc, PATH_ISMANUALFAXENTRYENABLED)
            If strValue.Length = 0 Then
                mflgIsManualFaxEntryEnabled = True
            Else
                mflgIsManualFaxEntryEnabled = Utilities.StringToBool(strValue)
            End If


            ' Missing home server or home team flags default to True, the same as the field
            ' initializers.
            strValue = Utilities.GetElementValue(pDoc, PATH_USEHOMESERVER)
            If strValue.Length = 0 Then
                mflgUseHomeServer = True
            Else
                mflgUseHomeServer = Utilities.StringToBool(strValue)
            End If

            strValue = Utilities.GetElementValue(pDoc, PATH_USEHOMETEAM)
            If strValue.Length = 0 Then
                mflgUseHomeTeam = True
            Else
                mflgUseHomeTeam = Utilities.StringToBool(strValue)
            End If

            ' LastUsedServer and LastUsedTeam are always overwritten, even when the elements are
            ' absent.
            strValue = Utilities.GetElementValue(pDoc, PATH_LASTUSEDSERVER)
            mintLastUsedServer = Utilities.StringToInt(strValue)

            mstrLastUsedTeam = Utilities.GetElementValue(pDoc, PATH_LASTUSEDTEAM)

            ' A missing, zero or non-positive stored size keeps the current dialog size. Only a
            ' positive number replaces it.
            strValue = Utilities.GetElementValue(pDoc, PATH_CAPTUREDIALOGHEIGHT)
            intDialogHeight = Utilities.StringToInt(strValue)
            If intDialogHeight > 0 Then
                mintDialogHeight = intDialogHeight
            End If
            strValue = Utilities.GetElementValue(pDoc, PATH_CAPTUREDIALOGWIDTH)
            intDialogWidth = Utilities.StringToInt(strValue)
            If intDialogWidth > 0 Then
                mintDialogWidth = intDialogWidth
            End If

            'Now set the Server items.
            xnl = pDoc.SelectNodes(PATH_SERVER)
            ' Earlier servers are discarded, not merged. A document with no Server elements leaves
            ' an empty list, which makes ValidUser depend only on NoUserFile.
            mobjServerList = New cServerList
            For Each xn In xnl
                ' These indexes follow the order in which BuildUserFile writes a Server's scalar
                ' children: name, ID, machine, upload directory, default flag, fax certification.
                strServerName = Utilities.GetNodeValue(xn, 0)
                strValue = Utilities.GetNodeValue(xn, 1)
                intServerID = basUtilities.StringToInt(strValue)
                strMachineName = Utilities.GetNodeValue(xn, 2)
                strUploadDir = Utilities.GetNodeValue(xn, 3)
                strValue = Utilities.GetNodeValue(xn, 4)
                flgIsDefault = basUtilities.StringToBool(strValue)
                strValue = Utilities.GetNodeValue(xn, 5)
                flgFaxCertEquipped = basUtilities.StringToBool(strValue)

                ' Add returns the new cServer, and the nested loops below fill that server's
                ' collections.
                objServer = mobjServerList.Add(strServerName, intServerID, strMachineName, strUploadDir, flgIsDefault, _
                    flgFaxCertEquipped)
                'Set of DestCodes for the current Server.
                xnlDestCodes = xn.SelectNodes(PATH_DESTCODE)
                ' Only DestCode elements under this Server node are selected, because the path is
                ' relative to the node.
                For Each xnDestCode In xnlDestCodes
                    strValue = Utilities.GetNodeValue(xnDestCode, 0)
                    intDestCode = basUtilities.StringToInt(strValue)
                    strDescription = Utilities.GetNodeValue(xnDestCode, 1)

                    'Addthe DestCode to the Server's DestinationCodes array.
                    objServer.DestinationCodes.Add(intDestCode, strDescription)
                Next

                'Set of FaxRecips for the current Server.
                xnlFaxRecips = xn.SelectNodes(PATH_FAXRECIP)
                ' FaxRecips and FaxFavorites share the same four-child layout, so both loops reuse
                ' the same temporary variables.
                For Each xnFaxRecip In xnlFaxRecips
                    strValue = Utilities.GetNodeValue(xnFaxRecip, 0)
                    lngFaxDialID = Utilities.StringToInt(strValue)
                    strGroupName = Utilities.GetNodeValue(xnFaxRecip, 1)
                    strPhoneNum = Utilities.GetNodeValue(xnFaxRecip, 2)
                    strRecipName2 = Utilities.GetNodeValue(xnFaxRecip, 3)

                    'Add the FaxRecip to the Server's FaxRecipients array.
                    objServer.FaxRecipients.Add(lngFaxDialID, strGroupName, strPhoneNum, strRecipName2)
                Next

                'Set of FaxFavorites for the current Server.
                xnlFaxRecips = xn.SelectNodes(PATH_FAXFAVORITE)
                For Each xnFaxRecip In xnlFaxRecips
                    strValue = Utilities.GetNodeValue(xnFaxRecip, 0)
                    lngFaxDialID = Utilities.StringToInt(strValue)
                    strGroupName = Utilities.GetNodeValue(xnFaxRecip, 1)
                    strPhoneNum = Utilities.GetNodeValue(xnFaxRecip, 2)
                    strRecipName2 = Utilities.GetNodeValue(xnFaxRecip, 3)

                    'Add the FaxRecip to the Server's FaxFavorites array.
                    objServer.FaxFavorites.Add(lngFaxDialID, strGroupName, strPhoneNum, strRecipName2)
                Next

                'Set of CoversheetNotes for the current Server.
                xnlCoversheetNotes = xn.SelectNodes(PATH_COVERSHEETNOTE)
                ' The Guid constructor throws on an empty or malformed ID. That exception leaves
                ' all loops for the outer Catch, so the whole load returns False and later servers
                ' are not read.
                For Each xnCoversheetNote In xnlCoversheetNotes
                    strValue = Utilities.GetNodeValue(xnCoversheetNote, 0)
                    oShortGUID = New System.Guid(strValue)
                    strValue = Utilities.GetNodeValue(xnCoversheetNote, 1)
                    lngCSNoteID = Utilities.StringToInt(strValue)
                    strNoteUserID = Utilities.GetNodeValue(xnCoversheetNote, 2)
                    strNoteSubject = Utilities.GetNodeValue(xnCoversheetNote, 3)
                    strNoteBody = Utilities.GetNodeValue(xnCoversheetNote, 4)

                    objServer.CoversheetNotes.Add(oShortGUID, lngCSNoteID, strNoteUserID, strNoteSubject, strNoteBody)
                Next

                'Set of Teams for the current Server.
                xnlTeam = xn.SelectNodes(PATH_TEAM)
                ' Team children are read by index 0 to 6, in the order BuildUserFile writes them.
                For Each xnTeam In xnlTeam
                    strTeamId = Utilities.GetNodeValue(xnTeam, 0)
                    strTeamDescription = Utilities.GetNodeValue(xnTeam, 1)
                    strTeamHospital = Utilities.GetNodeValue(xnTeam, 2)
                    strTeamDepartment = Utilities.GetNodeValue(xnTeam, 3)
                    strValue = Utilities.GetNodeValue(xnTeam, 4)
                    intTeamServerID = Utilities.StringToInt(strValue)
                    strValue = Utilities.GetNodeValue(xnTeam, 5)
                    flgFaxCertEquippedTeam = Utilities.StringToBool(strValue)
                    strValue = Utilities.GetNodeValue(xnTeam, 6)
                    flgIsDefaultTeam = Utilities.StringToBool(strValue)

                    'Addthe Team to the Server's TeamList.
                    objServer.TeamList.Add(strTeamId, strTeamDescription, strTeamHospital, strTeamDepartment, intTeamServerID, flgFaxCertEquippedTeam, flgIsDefaultTeam)
                Next

                'Set of NotifyRecips for the current Server.
                xnlNotifyRecips = xn.SelectNodes(PATH_NOTIFYRECIP)
                ' Secondary recipients are read for every recipient, whatever its type, while
                ' BuildUserFile writes them only for type S.
                For Each xnNotifyRecip In xnlNotifyRecips
                    strRecipId = Utilities.GetNodeValue(xnNotifyRecip, 0)
                    strRecipName = Utilities.GetNodeValue(xnNotifyRecip, 1)
                    strRecipType = Utilities.GetNodeValue(xnNotifyRecip, 2)

                    'Add the Notify Recip to the Server's NotificationList.
                    objNotifyRecip = objServer.NotificationList.Add(strRecipId, strRecipName, strRecipType)

                    'Setup all additional secondary notification recipients for the master recipient.
                    xnlSecGrpRecips = xnNotifyRecip.SelectNodes(PATH_NOTIFYSECGROUPRECIP)
                    For Each xnSecGrpRecip In xnlSecGrpRecips
                        strRecipId = Utilities.GetNodeValue(xnSecGrpRecip, 0)
                        strRecipName = Utilities.GetNodeValue(xnSecGrpRecip, 1)
                        strRecipType = Utilities.GetNodeValue(xnSecGrpRecip, 2)

                        'Add the Notify Recip to the Server's NotificationList > NotifyRecp > SecGroup.
                        objNotifyRecip.SecGroup.Add(strRecipId, strRecipName, strRecipType)
                    Next
                Next

                'Set of Payers for the current Server.
                xnlPayers = xn.SelectNodes(PATH_PAYER)
                ' Payer elements with an empty name are skipped, so blank entries in the file
                ' never reach PayerList.
                For Each xnPayer In xnlPayers
                    strInvolvedPayer = Utilities.GetNodeValue(xnPayer, 0)
                    If strInvolvedPayer.Length > 0 Then
                        'Addthe Payer to the Server's PayerList.
                        objServer.PayerList.Add(strInvolvedPayer)
                    End If
                Next


                'Set of Custom Fields for the current Server.
                objServer.CustomFields = New cCustomFields
                ' The server's CustomFields collection has just been replaced with a new one. Each
                ' CustomField node adds an empty entry through Add(), and that entry's properties
                ' are then set from child indexes 0 to 5.
                xnlCustomFields = xn.SelectNodes(PATH_CUSTOMFIELD)
                For Each xnCustomField In xnlCustomFields
                    objCustomField = objServer.CustomFields.Add()
                    strValue = Utilities.GetNodeValue(xnCustomField, 0)
                    objCustomField.FieldID = Utilities.StringToInt(strValue)
                    objCustomField.FieldType = Utilities.GetNodeValue(xnCustomField, 1)
                    objCustomField.FieldName = Utilities.GetNodeValue(xnCustomField, 2)
                    objCustomField.DefaultValue = Utilities.GetNodeValue(xnCustomField, 3)
                    strValue = Utilities.GetNodeValue(xnCustomField, 4)
                    objCustomField.Required = Utilities.StringToBool(strValue)
                    objCustomField.ActualValue = Utilities.GetNodeValue(xnCustomField, 5)

                    'Set of Values for the current Custom Field.
                    xnlValues = xnCustomField.SelectNodes(PATH_FIELDVALUEITEM)
                    ' Empty field values are skipped, so a FieldValueItem with no text does not
                    ' add a choice.
                    For Each xnValue In xnlValues
                        strFieldValue = Utilities.GetNodeValue(xnValue, 0)
                        If strFieldValue.Length > 0 Then
                            'Addthe Value to the Custome Field's CustomFieldValues array.
                            objCustomField.CustomFieldValues.Add(strFieldValue)
                        End If
                    Next
                Next


                'Set of Standard Fields for the current Server.
                objServer.StandardFields = New cStandardFields
                ' StandardFields is also rebuilt from scratch, and each entry is added empty and
                ' then filled.
                xnlStandardFields = xn.SelectNodes(PATH_STANDARDFIELD)
                For Each xnStandardField In xnlStandardFields
                    objStandardField = objServer.StandardFields.Add()
                    strValue = Utilities.GetNodeValue(xnStandardField, 0)
                    ' A non-numeric ID gives whatever StringToInt returns, and CType turns that
                    ' into a StandardFieldIDs value even if no named member matches it.
                    objStandardField.FieldID = CType(Utilities.StringToInt(strValue), cStandardField.StandardFieldIDs)
                    strValue = Utilities.GetNodeValue(xnStandardField, 1)
                    objStandardField.IsRequired = Utilities.StringToBool(strValue)
                    objStandardField.Description = Utilities.GetNodeValue(xnStandardField, 2)
                Next

                'Get the current Black List.
                objServer.BlackList = New cBlackList
                ' BlackList is replaced with a new list. Unlike payers and field values, empty
                ' numbers are added as they are.
                xnlBlackList = xn.SelectNodes(PATH_BLACKLISTNUMBER)
                For Each xnBlackList In xnlBlackList
                    strValue = Utilities.GetNodeValue(xnBlackList, 0)

                    'Addthe Value to the BlackList array for this Server object.
                    objServer.BlackList.Add(strValue)
                Next

            Next

            ' Reached only when every server and every nested list has been read without an
            ' exception.
            LoadXMLDoc = True
            Debug.WriteLine("User File values successfully read.")

        Catch ex As Exception
            ' Fields assigned before the failure keep their new values, so the object may hold
            ' part of the document.
            gobjLog.WriteEntry(ex)
            LoadXMLDoc = False
        End Try

        Try
            pDoc.Clone()
        Catch
        End Try
    End Function


End Class
