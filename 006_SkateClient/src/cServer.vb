' Models one server the client works with: its identity, upload location and fax capability, plus
' the per-server lists tied to it. The constructor stores the identity fields from its arguments,
' works out a tracking-number block file path from the global settings, and creates every list
' object empty. Until a caller replaces one through its setter, each property returns a usable
' object. The properties are plain pass-throughs with no validation. cServerList builds these
' objects through its Add method.
Imports SkateLib.clsConstants
Imports SkateLib.basConstants
Imports System.Math

Public Class cServer

   '   cServer
   '   purpose: this class models an individual Server
   Private mstrServerName As String = ""
   ''' <summary>
   ''' Used as the lookup key by cServerList and as part of the tracking-number file name.
   ''' </summary>
   Private mintServerID As Integer = 0
   Private mstrMachineName As String = ""
   Private mstrUploadDir As String = ""
   ''' <summary>
   ''' cServerList.Add reads this flag only once, when it adds the server, to choose the list's
   ''' default server.
   ''' </summary>
   Private mflgIsDefault As Boolean = False
   Private mflgFaxCertEquipped As Boolean = False
   Private mobjTrackNoList As cTNBlock
   Private mobjDestCodes As cDestCodes
   Private mobjFaxRecips As SkateLib.cFaxRecips
   Private mobjFaxFavorites As SkateLib.cFaxRecips
   Private mobjCSNotes As SkateLib.cNotes
   Private mobjTeams As cTeamList
   Private mobjNotifyList As SkateLib.cNotifyList
   Private mobjCustomFields As SkateLib.cCustomFields
   Private mobjStandardFields As SkateLib.cStandardFields
   Private mobjPayerList As SkateLib.cPayerList
   Private mobjBlackList As SkateLib.cBlackList
   ''' <summary>
   ''' Computed once in the constructor; later changes to ServerID do not rename this file or rebind
   ''' TrackNoList.
   ''' </summary>
   Private mstrTNBlockFilePath As String = ""

   ''' <summary>
   ''' Arguments are stored unchecked; gobjSettings must already be initialised, because the file
   ''' path is read from it here.
   ''' </summary>
   Public Sub New(ByVal pServerName As String, ByVal pServerID As Integer, ByVal pMachineName As String, ByVal pUploadDir As String, ByVal pIsDefault As Boolean, ByVal pFaxCertEquipped As Boolean)
      mstrServerName = pServerName
      mintServerID = pServerID
      mstrMachineName = pMachineName
      mstrUploadDir = pUploadDir
      mflgIsDefault = pIsDefault
      mflgFaxCertEquipped = pFaxCertEquipped
      ' In communal mode all users share one file per server, e.g. ID 7 gives TrackNoDir &
      ' "7.dat"; otherwise the Windows user name is put in front, so user U with ID 7 gets
      ' TrackNoDir & U & "7.dat" and each user keeps a separate file.
      If gobjSettings.CommunalMode Then
         ' The directory is joined by plain concatenation, so TrackNoDir needs its trailing
         ' separator for the file to land inside it.
         mstrTNBlockFilePath = gobjSettings.TrackNoDir & mintServerID.ToString & ".dat"
      Else
         mstrTNBlockFilePath = gobjSettings.TrackNoDir & SystemInformation.UserName & mintServerID.ToString & ".dat"
      End If

      ' Built only after the path is settled, because cTNBlock receives the path when it is
      ' constructed.
      mobjTrackNoList = New cTNBlock(mstrTNBlockFilePath)
      ' Every remaining list starts empty so callers can fill it straight away without a null
      ' check.
      mobjDestCodes = New cDestCodes
      mobjTeams = New cTeamList
      mobjNotifyList = New SkateLib.cNotifyList
      mobjCustomFields = New SkateLib.cCustomFields
      mobjStandardFields = New SkateLib.cStandardFields
      mobjPayerList = New SkateLib.cPayerList
      mobjFaxRecips = New SkateLib.cFaxRecips
      ' Favorites get their own cFaxRecips instance, separate from FaxRecipients, so a change to
      ' one list does not show in the other.
      mobjFaxFavorites = New SkateLib.cFaxRecips
      mobjCSNotes = New SkateLib.cNotes
      mobjBlackList = New SkateLib.cBlackList
   End Sub

   Public Property ServerName() As String
      Get
         Return mstrServerName
      End Get
      Set(ByVal Value As String)
         mstrServerName = Value
      End Set
   End Property

   ''' <summary>
   ''' Changing the ID here changes later cServerList lookups, but the tracking-number file chosen
   ''' from the old ID stays in place.
   ''' </summary>
   Public Property ServerID() As Integer
      Get
         Return mintServerID
      End Get
      Set(ByVal Value As Integer)
         mintServerID = Value
      End Set
   End Property

   Public Property MachineName() As String
      Get
         Return mstrMachineName
      End Get
      Set(ByVal Value As String)
         mstrMachineName = Value
      End Set
   End Property

   Public Property UploadDir() As String
      Get
         Return mstrUploadDir
      End Get
      Set(ByVal Value As String)
         mstrUploadDir = Value
      End Set
   End Property

   ''' <summary>
   ''' Setting this after the server was added does not update cServerList.DefaultServer.
   ''' </summary>
   Public Property IsDefault() As Boolean
      Get
         Return mflgIsDefault
      End Get
      Set(ByVal Value As Boolean)
         mflgIsDefault = Value
      End Set
   End Property

   Public Property FaxCertEquipped() As Boolean
      Get
         Return mflgFaxCertEquipped
      End Get
      Set(ByVal Value As Boolean)
         mflgFaxCertEquipped = Value
      End Set
   End Property

   ''' <summary>
   ''' A replacement block keeps whatever path it was built with; mstrTNBlockFilePath is not updated
   ''' to match.
   ''' </summary>
   Public Property TrackNoList() As cTNBlock
      Get
         Return mobjTrackNoList
      End Get
      Set(ByVal Value As cTNBlock)
         mobjTrackNoList = Value
      End Set
   End Property

   Public Property DestinationCodes() As cDestCodes
      Get
         Return mobjDestCodes
      End Get
      Set(ByVal Value As cDestCodes)
         mobjDestCodes = Value
      End Set
   End Property

   Public Property FaxRecipients() As SkateLib.cFaxRecips
      Get
         Return mobjFaxRecips
      End Get
      Set(ByVal Value As SkateLib.cFaxRecips)
         mobjFaxRecips = Value
      End Set
   End Property

   Public Property FaxFavorites() As SkateLib.cFaxRecips
      Get
         Return mobjFaxFavorites
      End Get
      Set(ByVal Value As SkateLib.cFaxRecips)
         mobjFaxFavorites = Value
      End Set
   End Property


   Public Property TeamList() As cTeamList
      Get
         Return mobjTeams
      End Get
      Set(ByVal Value As cTeamList)
         mobjTeams = Value
      End Set
   End Property

   ''' <summary>
   ''' Like the other setters, this accepts Nothing, after which readers get Nothing instead of an
   ''' empty list.
   ''' </summary>
   Public Property NotificationList() As SkateLib.cNotifyList
      Get
         Return mobjNotifyList
      End Get
      Set(ByVal Value As SkateLib.cNotifyList)
         mobjNotifyList = Value
      End Set
   End Property

   Public Property CustomFields() As SkateLib.cCustomFields
      Get
         Return mobjCustomFields
      End Get
      Set(ByVal Value As SkateLib.cCustomFields)
         mobjCustomFields = Value
      End Set
   End Property

   Public Property StandardFields() As SkateLib.cStandardFields
      Get
         Return mobjStandardFields
      End Get
      Set(ByVal Value As SkateLib.cStandardFields)
         mobjStandardFields = Value
      End Set
   End Property

   Public Property PayerList() As SkateLib.cPayerList
      Get
         Return mobjPayerList
      End Get
      Set(ByVal Value As SkateLib.cPayerList)
         mobjPayerList = Value
      End Set
   End Property

   Public Property BlackList() As SkateLib.cBlackList
      Get
         Return mobjBlackList
      End Get
      Set(ByVal Value As SkateLib.cBlackList)
         mobjBlackList = Value
      End Set
   End Property

   Public Property CoversheetNotes() As SkateLib.cNotes
      Get
         Return mobjCSNotes
      End Get
      Set(ByVal Value As SkateLib.cNotes)
         mobjCSNotes = Value
      End Set
   End Property

End Class
