''' <summary>
''' Starts the desktop capture client and holds the shared state and helper routines the rest of the
''' program calls. Main builds the settings and then the logger, pulls data from a legacy root and
''' from the program folder into the common application-data folder, saves the config, stops a
''' second copy through a named mutex, signs the user in (single-user mode only) and starts a
''' background track-number poll before running the main form. The other routines wrap web service
''' calls that encrypt their arguments and decrypt the replies, upload captured packages and move
''' failed ones to a failover folder, and refill per-server track-number blocks. Background polls
''' guard themselves with the module's Boolean flags, and many routines log an exception and return
''' an empty or False value instead of rethrowing.
''' </summary>
Module basMain

	''' <summary>
	''' The signed-in user, created in Main as a communal or single-user instance from the
	''' CommunalMode setting; most service calls here take its RHAID and default server from it, so
	''' they assume Main has already set it.
	''' </summary>
	Public gobjCurrentUser As cUser
	''' <summary>
	''' Created first in Main; the logger takes its folder and size limit from it, so it must exist
	''' before anything else runs.
	''' </summary>
	Public gobjSettings As cSettings

	''' <summary>
	''' Assigned only after login succeeds; InitCapture writes to one of its text boxes and assumes
	''' it is already set.
	''' </summary>
	Public mainForm As frmMain
	''' <summary>
	''' The capture dialog most recently opened by ProcessCapture, which keeps using it while its
	''' AppendMode is True and otherwise replaces it with a new one.
	''' </summary>
	Public gobjDiagForm As frmDialog
	Public settingsForm As frmSettings
	Public usersettingsForm As frmUserSettings
	''' <summary>
	''' Created on demand by ShowStatusForm and reset to Nothing by CloseStatusForm, so Nothing here
	''' means no status window is showing.
	''' </summary>
	Public statusForm As frmStatus
	Public aboutForm As frmAbout
	Public alertForm As frmFailAlert

	''' <summary>
	''' Built in Main before the migration routines run, because their exception handlers write
	''' through it.
	''' </summary>
	Public gobjLog As SkateLib.Logger
	''' <summary>
	''' Created inside its own Try in Main; if construction throws it stays Nothing and startup
	''' continues.
	''' </summary>
	Public gobjTwain As DTI.ImageMan.Twain.TwainControl
    Public gobjVideoSource As AForge.Video.DirectShow.VideoCaptureDevice


	''' <summary>
	''' Cleared by PollUserDataOverride on each of its exit paths.
	''' </summary>
	Public gflgUpdatingProfile As Boolean = False
	Public gflgPrinting As Boolean = False
	''' <summary>
	''' Set by PollTNBlocks under mTNPollLock so that only one track-number poll runs at a time;
	''' each path taken after it is set clears it again.
	''' </summary>
	Public gflgPollingTN As Boolean = False
	Public gflgPollingPackages As Boolean = False
	''' <summary>
	''' True while PollUserData or PollUserDataOverride is walking the users; PollUserData returns
	''' at once when it finds it set.
	''' </summary>
	Public gflgPollingUser As Boolean = False
	''' <summary>
	''' Guards only the test-and-set of gflgPollingTN, not the polling work itself.
	''' </summary>
	Private ReadOnly mTNPollLock As New Object

    ''' <summary>
    ''' The far-past start value makes the first CheckUserPollDate call report a poll as due, since
    ''' the minute difference from it is always larger than any configured frequency.
    ''' </summary>
    Public gdtDateUserPolled As Date = #1/1/1800#
    Public gflgLoggingOn As Boolean = True

    Public gflgScanning As Boolean = False

    Public gintCalWidth As Integer = 0

    Public Const TWAIN_SCANNER As Integer = 0
    Public Const TWAIN_CAMERA As Integer = 1

	''' <summary>
	''' Holds the named mutex from PrevInstance; keeping it in a module field keeps it referenced
	''' for as long as the program runs.
	''' </summary>
	Public mPrevInstance As System.Threading.Mutex

    ''' <summary>
    ''' Order matters here: the logger needs the settings, both are needed by the migrations, and
    ''' UpdateConfigFile then saves whatever the migrations copied into the settings. The instance
    ''' check comes after these steps, so a second launch still runs the migration and save before
    ''' it exits.
    ''' </summary>
    Sub Main()


		'----------------------------------------
		' Initialize the settings instance
		'----------------------------------------
		gobjSettings = New cSettings("skate.net.config", False)

		'----------------------------------------
		' Initialize the logger service instance
		'----------------------------------------
		gobjLog = New SkateLib.Logger(gobjSettings.LogDir, gobjSettings.LogSizeLimit, "skate.log")
		' The legacy root is handled first, then the program folder; the second step only moves
		' files whose names are not already in the common folder.
		ResolveInstallLocation()
		ResolveCommonDataLocation()
		UpdateConfigFile()

		' Records the system default printer at startup so SetDefPrinter can put it back later;
		' this replaces any printer name the migration copied in, after the config was already
		' saved.
		gobjSettings.DefaultPrinter = GetDefPrinter()

        gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.INFORMATION, "GaltaTec client started.", 0, Nothing)

		'--------------------------------------------------------------------
		' Confirm no other instances are running; if so, exit this instance
		'--------------------------------------------------------------------
		If PrevInstance() Then
            gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.INFORMATION, "Previous instance of GaltaTec detected; exiting.", 0, Nothing)
			Exit Sub
		End If

		'-------------------------------------------------------------
		' Scrub any orphaned document files from the capture folder
		'-------------------------------------------------------------
		ClearCaptureOrphans()


        ' A failure to construct the scanner control is only logged; gobjTwain then stays Nothing
        ' and the rest of startup goes on.
        Try
			gobjTwain = New DTI.ImageMan.Twain.TwainControl
		Catch ex As Exception
			gobjLog.WriteEntry(ex, Nothing)
		End Try

		' The delegate is created here but started only after login, so the poll sees the
		' signed-in user.
		Dim pft As New basMain.PollTNBlocksDelegate(AddressOf PollTNBlocks)

		'--------------------------------------
		' Prepare to display the main form
		'--------------------------------------
        Application.EnableVisualStyles()


        '--------------------------------------------------
        ' Instantiate the user object and attempt login
        '--------------------------------------------------
        If gobjSettings.CommunalMode Then

			' Communal mode does no login at startup; the polls instead load each user file from
			' the users folder as they go.
			gobjCurrentUser = New cUserCommunal

        Else

            gobjCurrentUser = New cUserSingle

            With gobjCurrentUser

                Dim actData As cActivationData = Nothing

                ' A failed or cancelled login ends Main before the main form exists, so the
                ' process simply exits.
                If Not .Login(actData) Then Exit Sub

            End With

        End If

		' Runs PollTNBlocks on a thread-pool thread with no callback, so its errors surface only
		' through its own logging.
		pft.BeginInvoke(Nothing, Nothing)

		' Initialize runs before Application.Run, which blocks until the main form closes.
		mainForm = New frmMain()
		mainForm.Initialize()

		'------------------------------
		' Show the main form
		'------------------------------
		Application.Run(mainForm)


	End Sub

	''' <summary>
	''' Maps the NT major and minor version onto the WIN_ constants: 5.0 gives WIN_2000, any other
	''' 5.x WIN_XP, 6.0 WIN_VISTA and any other 6.x WIN_7, so 6.1 returns 4 and 6.2 also returns 4.
	''' Any other major version, or a non-NT platform, returns 0.
	''' </summary>
	Public Function GetOSVersion() As Integer

		Dim os = Environment.OSVersion
		Dim ver = os.Version
		Dim ret As Integer = 0

		If (os.Platform = PlatformID.Win32NT) Then
			Select Case ver.Major
				Case 5
					If ver.Minor = 0 Then
						ret = WIN_2000
					Else
						ret = WIN_XP
					End If
				Case 6
					If ver.Minor = 0 Then
						ret = WIN_VISTA
					Else
						ret = WIN_7
					End If
			End Select
		Else
			ret = 0
		End If

		Return ret

	End Function

	''' <summary>
	''' Returns the full version in Version.ToString form, major.minor.build.revision, with no
	''' mapping.
	''' </summary>
	Function GetOSVersionLiteral() As String

		Dim os = Environment.OSVersion
		Dim ver = os.Version

		Return ver.ToString

	End Function

	Public Const MEMORY_PHYSICALTOTAL As Integer = 0
	Public Const MEMORY_PHYSICALAVAILABLE As Integer = 1
	Public Const MEMORY_VIRTUALTOTAL As Integer = 2
	Public Const MEMORY_VIRTUALAVAILABLE As Integer = 3

	''' <summary>
	''' Returns the requested figure in bytes from ComputerInfo; a type outside the four MEMORY_
	''' constants leaves lret at its default and returns 0.
	''' </summary>
	Public Function GetSystemMemory(ByVal pMemoryType As Integer) As Long

		Dim lret As Long
		Dim ci As New Microsoft.VisualBasic.Devices.ComputerInfo

		Select Case pMemoryType

			Case MEMORY_PHYSICALTOTAL

				lret = CLng(ci.TotalPhysicalMemory)

			Case MEMORY_PHYSICALAVAILABLE

				lret = CLng(ci.AvailablePhysicalMemory)

			Case MEMORY_VIRTUALTOTAL

				lret = CLng(ci.TotalVirtualMemory)

			Case MEMORY_VIRTUALAVAILABLE

				lret = CLng(ci.AvailableVirtualMemory)

		End Select

		Return lret

	End Function


	Private Declare Function WriteProfileString Lib "kernel32" Alias "WriteProfileStringA" _
					(ByVal lpszSection As String, ByVal lpszKeyName As String, ByVal lpszString As String) As Long

	''' <summary>
	''' The string lParam passes the section name as ANSI text, matching the A entry point used for
	''' the broadcast in SetDefPrinter.
	''' </summary>
	Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" _
		(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lparam As String) As Integer

	Private Declare Function SendNotifyMessage Lib "user32" Alias "SendNotifyMessageA" _
		(ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As VariantType) As Integer

	''' <summary>
	''' HWND_BROADCAST addresses every top-level window, and WM_WININICHANGE tells them that
	''' settings in the named section changed.
	''' </summary>
	Private Const HWND_BROADCAST As Integer = &HFFFF
	Private Const WM_WININICHANGE As Integer = &H1A

	''' <summary>
	''' Takes a buffer and its size in characters by reference; it returns False when there is no
	''' default printer or the buffer is too small.
	''' </summary>
	Public Declare Function GetDefaultPrinter Lib "winspool.drv" Alias "GetDefaultPrinterA" (ByVal pszBuffer As System.Text.StringBuilder, ByRef size As Integer) As Boolean
	Private Declare Function SetDefaultPrinter Lib "winspool.drv" Alias "SetDefaultPrinterA" (ByVal pszPrinter As String) As Integer

	''' <summary>
	''' Writes the current user's service address, default server ID and proxy settings to a data
	''' file under the common application-data folder; it reads gobjCurrentUser, so it needs a
	''' signed-in user, and a failure is only logged.
	''' </summary>
	Sub CreateUpdaterDataFile()

		Dim fPath As String = SkateLib.Utilities.EnsureBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)) & "skate\skate.dat"


		Try

			AutoLib.Utilities.CreateClientDataFile(gobjCurrentUser.WSURL, gobjCurrentUser.ServerList.DefaultServer.ServerID, gobjSettings.ProxyServer, gobjSettings.ProxyUserName, gobjSettings.ProxyPWD, _
												   gobjSettings.BypassProxy, fPath)

		Catch ex As Exception

			gobjLog.WriteEntry(ex, Nothing)

		End Try


	End Sub

	''' <summary>
	''' Migrates from a fixed legacy root, returning True at once when that root does not exist.
	''' Otherwise it reads the old config, copies selected settings into gobjSettings, moves four
	''' data folders into their configured places, and reports whether every move succeeded.
	''' </summary>
	Function ResolveInstallLocation() As Boolean

		Dim oldConfig As String = "c:\skate\skate.net.config"
		Dim oldUsers As String = "c:\skate\users\"
		Dim oldTrackNo As String = "c:\skate\trackno\"
		Dim oldFailover As String = "c:\skate\failover\"
		Dim oldLog As String = "c:\skate\log\"

		' Starts True so the And chain below ends True only when every MoveDirectory call returns
		' True.
		Dim flgMove As Boolean = True

		Dim oldSettings As cSettings

		If Not System.IO.Directory.Exists("c:\skate\") Then Return True

		'--------------------------------------------------------------
		' Attempt to convert and migrate the legacy configuration
		'--------------------------------------------------------------
		Try

			oldSettings = New cSettings(oldConfig, True)

			' Settings are copied only when the old config loaded with no config error. Numeric
			' values are copied only when positive, so an unset zero keeps the current default,
			' while Boolean and text values such as the proxy fields and default printer are
			' copied as they are, even when empty. Any exception while reading is logged, and the
			' folder moves still run.
			If oldSettings.ConfigError = SkateLib.eGaltaTecExceptionID.GALTATEC_CONFIG_NONE Then

				'----------------------------------------------------
				' If there are any settings from the old config file
				' that we want to keep; then add them here....
				'----------------------------------------------------

				'---------------------------
				' BWScanResolution
				'---------------------------
				If oldSettings.BWScanResolution > 0 Then
					' For example, an old value of 0 leaves the current resolution alone, while
					' 300 replaces it.
					gobjSettings.BWScanResolution = oldSettings.BWScanResolution
				End If

				'---------------------------
				' BypassProxy
				'---------------------------
				gobjSettings.BypassProxy = oldSettings.BypassProxy

				'---------------------------
				' CommonMode
				'---------------------------
				gobjSettings.CommunalMode = oldSettings.CommunalMode

				'---------------------------
				' CommunalTimeout
				'---------------------------
				If oldSettings.CommunalTimeout > 0 Then
					gobjSettings.CommunalTimeout = oldSettings.CommunalTimeout
				End If

				'---------------------------
				' DefaultPrinter
				'---------------------------
				gobjSettings.DefaultPrinter = oldSettings.DefaultPrinter

				'---------------------------
				' DefaultPrintResolution
				'---------------------------
				If oldSettings.DefaultPrintResolution > 0 Then
					gobjSettings.DefaultPrintResolution = oldSettings.DefaultPrintResolution
				End If

				'---------------------------
				' DefaultScannerID
				'---------------------------
				gobjSettings.DefaultScannerID = oldSettings.DefaultScannerID

				'---------------------------
				' FailoverScanResolution
				'---------------------------
				If oldSettings.FailoverScanResolution > 0 Then
					gobjSettings.FailoverScanResolution = oldSettings.FailoverScanResolution
				End If

				'---------------------------
				' ProxyPWD
				'---------------------------
				gobjSettings.ProxyPWD = oldSettings.ProxyPWD

				'---------------------------
				' ProxyServer
				'---------------------------
				gobjSettings.ProxyServer = oldSettings.ProxyServer

				'---------------------------
				' ProxyUserName
				'---------------------------
				gobjSettings.ProxyUserName = oldSettings.ProxyUserName

				'---------------------------
				' ScanBitDepth
				'---------------------------
				If oldSettings.ScanBitDepth > 0 Then
					gobjSettings.ScanBitDepth = oldSettings.ScanBitDepth
				End If

				'---------------------------
				' ScanColorDepth
				'---------------------------
				If oldSettings.ScanColorDepth > 0 Then
					gobjSettings.ScanColorDepth = oldSettings.ScanColorDepth
				End If

				'---------------------------
				' ScanResolution
				'---------------------------
				If oldSettings.ScanResolution > 0 Then
					gobjSettings.ScanResolution = oldSettings.ScanResolution
				End If

				'---------------------------
				' UploadFileSizeLimit
				'---------------------------
				If oldSettings.UploadFileSizeLimit > 0 Then
					gobjSettings.UploadFileSizeLimit = oldSettings.UploadFileSizeLimit
				End If

			End If

		Catch ex As Exception
			gobjLog.WriteEntry(ex, Nothing)
		Finally


		End Try

		'----------------------------------------------------
		' Attempt to migrate any additional files
		'----------------------------------------------------
		flgMove = flgMove And MoveDirectory(oldUsers, gobjSettings.UsersDirectory)
		' And, unlike AndAlso, evaluates every MoveDirectory, so later folders are still moved
		' after an earlier one fails; the flag only records that some move failed.
		flgMove = flgMove And MoveDirectory(oldTrackNo, gobjSettings.TrackNoDir)
		flgMove = flgMove And MoveDirectory(oldFailover, gobjSettings.FailureDir)
		flgMove = flgMove And MoveDirectory(oldLog, gobjSettings.LogDir)


		'----------------------------------------------------
		' Delete the old install
		'----------------------------------------------------
		Try

			' Drops the reference to the legacy settings before the legacy root is deleted.
			oldSettings = Nothing

			' This delete runs only when every move succeeded, so a failed move leaves the legacy
			' root in place. A failure here is only logged and does not change the return
			' value.
			If flgMove Then System.IO.Directory.Delete("c:\skate", True)

		Catch ex As Exception

			gobjLog.WriteEntry(ex, Nothing)

		Finally


		End Try


		' Main calls this without checking the result.
		Return flgMove

	End Function

	''' <summary>
	''' Copies the config and moves data files from the program's startup folder into the common
	''' application-data folder. The config is copied, not moved, and only when no common config
	''' exists yet; each file in the users, trackno, failover and log folders is moved only when no
	''' file of the same name is already in the target, so common data wins and the local duplicate
	''' stays behind. Each folder has its own Try with an empty handler, so a missing local folder
	''' or a failed move silently stops that folder and goes on to the next.
	''' </summary>
	Sub ResolveCommonDataLocation()


		'----------------------------------
		' Local variable declarations
		'----------------------------------
		Dim localRoot As String = ""
		Dim commonRoot As String = ""

		Dim localConfig As String = ""
		Dim commonConfig As String = ""
		Dim localUsers As String = ""
		Dim commonUsers As String = ""
		Dim localTrackNo As String = ""
		Dim commonTrackNo As String = ""
		Dim localFailover As String = ""
		Dim commonFailover As String = ""
		Dim localLog As String = ""
		Dim commonLog As String = ""

		Dim files() As String
		Dim currFile As String = ""
		Dim currTarget As String = ""
		Dim ndx As Integer = 0

		Dim flgMove As Boolean = True

		'------------------------------------------------
		' Populate local variable with data
		'------------------------------------------------

		' Local AppData paths
		localRoot = SkateLib.Utilities.EnsureBackSlash(Application.StartupPath)
		localConfig = localRoot & "skate.net.config"
		localUsers = localRoot & "users\"
		localTrackNo = localRoot & "trackno\"
		localFailover = localRoot & "failover\"
		localLog = localRoot & "log\"

		' Common AppData paths
		commonRoot = SkateLib.Utilities.EnsureBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)) & "skate\"
		commonConfig = commonRoot & "skate.net.config"
		commonUsers = commonRoot & "users\"
		commonTrackNo = commonRoot & "trackno\"
		commonFailover = commonRoot & "failover\"
		commonLog = commonRoot & "log\"

		'------------------------------------------------------
		' Start migrating each data type as required using
		' the corresponding local and common variables above
		'------------------------------------------------------

		'-------------------------------------------
		' Migrate all configuration data
		'-------------------------------------------
		Try
			' An existing common config is never overwritten, so local edits made after the first
			' migration are not carried over.
			If Not IO.File.Exists(commonConfig) Then
				If IO.File.Exists(localConfig) Then
					IO.File.Copy(localConfig, commonConfig)
				End If
			End If
		Catch ex As Exception

		End Try


		'-------------------------------------------
		' Migrate all User XML files
		'-------------------------------------------
		Try

			' GetFiles throws when the local folder does not exist, which simply skips this block;
			' a failing Move part-way through leaves the remaining files of this folder in place.
			files = IO.Directory.GetFiles(localUsers)

			If files.Length > 0 Then

				For ndx = 0 To files.Length - 1

					currFile = files(ndx)
					currTarget = commonUsers & SkateLib.Utilities.GetFilename(currFile)

					' Move throws if the target folder does not exist, which ends this folder's
					' loop through the empty handler.
					If Not IO.File.Exists(currTarget) Then IO.File.Move(currFile, currTarget)

				Next

			End If

		Catch ex As Exception

		End Try

		'-------------------------------------------
		' Migrate all Track Number block files
		'-------------------------------------------
		Try

			files = IO.Directory.GetFiles(localTrackNo)

			If files.Length > 0 Then

				For ndx = 0 To files.Length - 1

					currFile = files(ndx)
					currTarget = commonTrackNo & SkateLib.Utilities.GetFilename(currFile)

					If Not IO.File.Exists(currTarget) Then IO.File.Move(currFile, currTarget)

				Next

			End If

		Catch ex As Exception

		End Try

		'-------------------------------------------
		' Migrate all failover data
		'-------------------------------------------
		Try

			files = IO.Directory.GetFiles(localFailover)

			If files.Length > 0 Then

				For ndx = 0 To files.Length - 1

					currFile = files(ndx)
					currTarget = commonFailover & SkateLib.Utilities.GetFilename(currFile)

					If Not IO.File.Exists(currTarget) Then IO.File.Move(currFile, currTarget)

				Next

			End If

		Catch ex As Exception

		End Try

		'-------------------------------------------
		' Migrate all log data
		'-------------------------------------------
		Try

			files = IO.Directory.GetFiles(localLog)

			If files.Length > 0 Then

				For ndx = 0 To files.Length - 1

					currFile = files(ndx)
					currTarget = commonLog & SkateLib.Utilities.GetFilename(currFile)

					If Not IO.File.Exists(currTarget) Then IO.File.Move(currFile, currTarget)

				Next

			End If

		Catch ex As Exception

		End Try


	End Sub

	''' <summary>
	''' Saves the settings so values copied in by the migrations persist; a failure is logged and
	''' not raised.
	''' </summary>
	Sub UpdateConfigFile()

		Try


			gobjSettings.Save()

		Catch ex As Exception

			gobjLog.WriteEntry(ex, Nothing)

		End Try

	End Sub


	''' <summary>
	''' Deletes old files from the log folder, judging age by creation time; any file whose path
	''' ends in "log" is kept, including the current log file named in Main.
	''' </summary>
	Sub ClearLogs()

		Dim ndx As Integer = 0
		Dim logFiles() As String
		Dim fName As String = ""
		Dim fInfo As System.IO.FileInfo

		Dim currTime As Date = Now
		Dim endDate As Date

		Dim lvnFields As SkateLib.LoggerFieldValues

		Try

			logFiles = System.IO.Directory.GetFiles(gobjSettings.LogDir)

			' Cleanup runs only once the log folder holds 21 or more files. A missing
			' folder exits silently.
			If logFiles.Length < 21 Then Exit Sub

		Catch ex As Exception
			' A missing or unreadable log folder ends cleanup without logging.
			Exit Sub
		End Try

		For ndx = 0 To logFiles.Length - 1

			fName = logFiles(ndx)

			If fName.EndsWith("log") Then Continue For

			Try

				fInfo = New System.IO.FileInfo(fName)

				endDate = fInfo.CreationTime

				fInfo = Nothing

				' Deletes only files created more than five days back: one created six days ago is
				' removed, one created five days ago is kept.
				If DateDiff(DateInterval.Day, endDate, currTime) > 5 Then
					IO.File.Delete(fName)
				End If

			Catch ex As Exception
				' A file that cannot be read or deleted is logged with its path and the loop moves
				' on to the next file.
				lvnFields = New SkateLib.LoggerFieldValues
				lvnFields.Add("Log File", fName)
				gobjLog.WriteEntry(ex, lvnFields)
			End Try

		Next

	End Sub

	''' <summary>
	''' Uses a 256-character buffer; when the API returns False, including when no default printer
	''' is set, the result is an empty string, and an exception is logged and also gives "".
	''' </summary>
	Function GetDefPrinter() As String

		Dim buffer As New System.Text.StringBuilder(256)
		Dim size As Integer = buffer.Capacity
		Dim ret As String = ""

		Try

			If GetDefaultPrinter(buffer, size) Then
				ret = buffer.ToString.Trim
			Else
				ret = ""
			End If

		Catch ex As Exception

			gobjLog.WriteEntry(ex, Nothing)
			ret = ""

		Finally


		End Try

		Return ret

	End Function

	Delegate Sub SetDefPrinterDelegate()
	''' <summary>
	''' Runs SetDefPrinter on a thread-pool thread so the caller returns without waiting for the
	''' broadcast; the lambda discards its Boolean result.
	''' </summary>
	Sub ResetDefaultPrinter()

		Dim pft As New SetDefPrinterDelegate(Function() basMain.SetDefPrinter)

		pft.BeginInvoke(Nothing, Nothing)

	End Sub

	''' <summary>
	''' Puts the printer saved at startup back as the system default, but only when the current
	''' default is empty or equals the one fixed printer name this code checks for. For example, a
	''' current default of "Office Laser" is left alone and True is returned; if the saved name is
	''' empty it returns False; an exception while setting or broadcasting is logged and True is
	''' still returned.
	''' </summary>
	Function SetDefPrinter() As Boolean


		'-------------------------------------------------------------
		' Try to reset this with GaltaTec as the local default printer
		'-------------------------------------------------------------

		Dim sPrinter As String
		Dim sSection As String = "windows"

		Dim currPrinter As String = GetDefPrinter()


		' Any other non-empty default means the user has already chosen a different printer, so
		' nothing is changed.
		If currPrinter.Length > 0 And currPrinter <> "GaltaTec" Then
			Return True
		End If


		If gobjSettings.DefaultPrinter.Length = 0 Then Return False


		Try

			sPrinter = gobjSettings.DefaultPrinter

			' The API result is not examined; the broadcast goes out either way.
			SetDefaultPrinter(sPrinter)
			'
			' now broadcast the notification across the system.
			' NOTE: Using SendMessage with a broadcast is one case where it is NOT
			' a good idea to use DoEvents - it's possible to end up recursively posting
			' this message in rare cases.
			'
			SendMessage(HWND_BROADCAST, WM_WININICHANGE, 0, "windows")


		Catch ex As Exception

			gobjLog.WriteEntry(ex, Nothing)

		End Try

		Return True

	End Function


	''' <summary>
	''' Shows the login form modally and copies its fields out; Cancelled tells the caller the user
	''' backed out rather than entering credentials.
	''' </summary>
	Function GetLogin() As cActivationData

		Dim actData As New cActivationData
		Dim loginForm As frmLogin = New frmLogin

		loginForm.ShowDialog()

		actData.RHAID = loginForm.RHAID
		actData.Password = loginForm.Password
		actData.HomeMode = loginForm.WorkingFromHome
		actData.Cancelled = loginForm.Cancel

		Return actData

	End Function


	''' <summary>
	''' Has the event-handler signature so it can be wired to a menu or button; it opens the help
	''' address through the shell's default handler and shows a message box if that fails.
	''' </summary>
	Public Sub ShowHelp(ByVal sender As Object, ByVal e As EventArgs)


		Try

            ' When GetHelpToken returns empty, because the user is not logged in or the service
            ' call failed, the address is still opened with an empty token.
            Process.Start(BuildHelpURL())

        Catch ex As Exception

            gobjLog.WriteEntry(ex, Nothing)

            MessageBox.Show("An error was encountered attempting to display online help. If this problem persists, contact customer support.", "GaltaTec")

        Finally


        End Try

    End Sub

	''' <summary>
	''' The help portal signs the user in with the token the server hands out for the user.
	''' </summary>
	Function BuildHelpURL() As String

		' The token is URL-encoded so any reserved characters in the decrypted reply survive as
		' one query value.
		Return "http://help.brightline.example/MyPortal?token=" & System.Web.HttpUtility.UrlEncode(GetHelpToken())

	End Function

	''' <summary>
	''' Navigates the form's browser to the feedback address before showing the form.
	''' </summary>
	Public Sub ShowTellUs(ByVal sender As Object, ByVal e As EventArgs)

		Dim frm As New frmTellUs
		Dim url As String = BuildTellUsURL()

		frm.wb.Navigate(url)

		frm.Show()

	End Sub

	''' <summary>
	''' Builds a query string such as ServerID=12&amp;UserID=ab1&amp;IsEmailFound=false&amp;Phone=
	''' when neither setting is found, encrypts it, URL-encodes the result and appends it to the
	''' data parameter.
	''' </summary>
	Function BuildTellUsURL() As String

		Dim ret As String = "http://www.brightline.example/feedback/index.cfm?data="
		Dim enc As String = ""

		Dim sb As New System.Text.StringBuilder(200)

		Dim email As String = ""
		Dim phone As String = ""

		' Each lookup is a separate web service call; a failed call returns "", which is reported
		' as IsEmailFound=false or an empty Phone value.
		email = GetUserSetting(gobjCurrentUser.RHAID, "email")
		phone = GetUserSetting(gobjCurrentUser.RHAID, "phone")

		sb.Append("ServerID=")
		sb.Append(gobjCurrentUser.ServerList.DefaultServer.ServerID.ToString)
		sb.Append("&UserID=")
		sb.Append(gobjCurrentUser.RHAID)
		sb.Append("&IsEmailFound=")

		If email.Length = 0 Then
			sb.Append("false")
		Else
			sb.Append("true")
			sb.Append("&Email=")
			sb.Append(email)
		End If

		sb.Append("&Phone=")

		If phone.Length > 0 Then
			sb.Append(phone)
		End If

		enc = System.Web.HttpUtility.UrlEncode(LandaRen.Core.Utilities.Encryption.Encrypt(sb.ToString, "FEEDBACK_ENCRYPTION_KEY", True))

		ret &= enc


		Return ret


	End Function

	''' <summary>
	''' Returns "" when nobody is logged in; otherwise it sends the encrypted RHAID and default
	''' server ID to the user's service and decrypts the token it returns. Any exception is logged
	''' and "" returned.
	''' </summary>
	Function GetHelpToken() As String

		Dim ret As String = ""
		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader

		Dim rhaid As String = ""

		If Not gobjCurrentUser.LoggedIn Then Return ""

		Try

            rhaid = Encrypt(gobjCurrentUser.RHAID)
            ws = ResolveWebService(gobjCurrentUser.RHAID)
            ret = Decrypt(ws.GetHelpToken(rhaid, gobjCurrentUser.ServerList.DefaultServer.ServerID))

        Catch ex As Exception

			gobjLog.WriteEntry(ex, Nothing)

		Finally

		End Try

		Return ret

	End Function

	''' <summary>
	''' Sends the encrypted RHAID and setting name with the current user's default server ID, which
	''' is passed unencrypted, and decrypts the reply; any exception is logged and "" returned.
	''' </summary>
	Function GetUserSetting(ByVal pRHAID As String, ByVal pSetting As String) As String

		Dim ret As String = ""
		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader

		Try

            ws = ResolveWebService(pRHAID)
            ret = Decrypt(ws.GetUserSetting(Encrypt(pRHAID), gobjCurrentUser.ServerList.DefaultServer.ServerID, Encrypt(pSetting)))

        Catch ex As Exception

			gobjLog.WriteEntry(ex, Nothing)

		Finally


		End Try

		Return ret

	End Function

	''' <summary>
	''' Works in two stages: fetching the photo bytes from the user's service, then converting them
	''' into an Image. Each stage logs its own exception, so a failed fetch is followed by a failed
	''' conversion and the result is Nothing.
	''' </summary>
	Function GetPatientPhoto(ByVal pVisitID As Integer, ByVal pHL7Visit As Integer) As Image

		Dim ret() As Byte
		Dim img As Image
		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader

		Try

            ws = ResolveWebService(gobjCurrentUser.RHAID)

            ret = ws.GetPatientPhoto(gobjCurrentUser.ServerList.DefaultServer.ServerID, _
                                              pVisitID, _
                                             pHL7Visit)


        Catch ex As Exception
			gobjLog.WriteEntry(ex, Nothing)
		End Try

		Try
			img = SkateLib.Utilities.ByteArrayToImage(ret)
		Catch ex As Exception
			gobjLog.WriteEntry(ex, Nothing)
		End Try

		Return img

	End Function


	''' <summary>
	''' Builds the service client by hand against the default service address with a 2 * 60000 =
	''' 120000 ms timeout, and sends a header holding the encrypted app GUID and RHAID. The reply is
	''' returned without decrypting; ActivateUser decrypts it. Any exception is logged and ""
	''' returned.
	''' </summary>
	Function GetUserFlag(ByVal pRHAID As String, ByVal pFlag As String) As String

		Dim ret As String = ""
		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader

		Try

			hdr = New SkateClient.SkateServices.SKInfoHeader
			hdr.AppGUID = Encrypt(gobjSettings.AppGUID)
			hdr.RHAID = Encrypt(pRHAID)

			ws = New SkateClient.SkateServices.SkateServices
			SetProxy(ws)
			ws.SKInfoHeaderValue = hdr

			ws.Url = gobjSettings.DefaultWSURL
			ws.Timeout = 2 * 60000

			ret = ws.RP8GetUserFlag(Encrypt(pRHAID), Encrypt(pFlag))

			gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.INFORMATION, "User Flag retrieved from corporate: " & ret, 0, Nothing)

		Catch ex As Exception

			gobjLog.WriteEntry(ex, Nothing)

		End Try

		Return ret

	End Function

	''' <summary>
	''' Asks the default service for the service address assigned to the user and returns it
	''' decrypted, or "" after logging any exception.
	''' </summary>
	Function GetUsersURL(ByVal pRHAID As String) As String

		Dim ret As String = ""
		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader

		Try

			hdr = New SkateClient.SkateServices.SKInfoHeader
			hdr.AppGUID = Encrypt(gobjSettings.AppGUID)
			hdr.RHAID = Encrypt(pRHAID)

			ws = New SkateClient.SkateServices.SkateServices
			SetProxy(ws)
			ws.SKInfoHeaderValue = hdr

			ws.Url = gobjSettings.DefaultWSURL
			ws.Timeout = 2 * 60000

            ret = Decrypt(ws.GetAssignedURL(Encrypt(pRHAID)))

            gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.INFORMATION, "URL retrieved from corporate: " & ret, 0, Nothing)

        Catch ex As Exception

            gobjLog.WriteEntry(ex, Nothing)

        Finally

        End Try

        Return ret

	End Function

	''' <summary>
	''' Activates an account in four steps: show a status window, fetch the user's assigned address
	''' and the ALLOWHOMEMODE flag from the default service, call activation at the chosen address,
	''' then close the status window. The returned object carries the user data, GotData, Activated
	''' and a message for the user; HomeMode is copied from the request, not from the flag. pActData
	''' itself is not changed.
	''' </summary>
	Function ActivateUser(ByRef pActData As cActivationData) As cActivationData

		Dim rha_eid As String = ""
		Dim pwd_eid As String = ""
		Dim wsURL_user As String = ""
		Dim wsURL_homeMode As String = ""
		Dim flgAllowHomeMode As Boolean = False

		Dim ret As New cActivationData
		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader

		ret.RHAID = pActData.RHAID
		ret.Password = pActData.Password

		rha_eid = Encrypt(pActData.RHAID)
		pwd_eid = Encrypt(pActData.Password)

		Try
			' Status-window errors are swallowed so they cannot block activation.
			ShowStatusForm(0, "Activating account...")
		Catch ex As Exception
		End Try

		wsURL_user = GetUsersURL(pActData.RHAID)

        Dim alwHomeMode As String = Decrypt(GetUserFlag(pActData.RHAID, "ALLOWHOMEMODE"))
        flgAllowHomeMode = SkateLib.Utilities.StringToBool(alwHomeMode)


        Dim resp As String = ""

        Try

            hdr = New SkateClient.SkateServices.SKInfoHeader
			hdr.AppGUID = Encrypt(gobjSettings.AppGUID)
			hdr.RHAID = Encrypt(pActData.RHAID)

			ws = New SkateClient.SkateServices.SkateServices
			SetProxy(ws)
			ws.SKInfoHeaderValue = hdr


			' The default address is used only when home mode is both allowed and requested; for
			' example, an allowed flag with HomeMode False still uses the user's own address.
			If flgAllowHomeMode And pActData.HomeMode Then
				ws.Url = gobjSettings.DefaultWSURL
			Else
				ws.Url = wsURL_user
			End If


			ws.Timeout = 2 * 60000

            ret.UserData = Decrypt(ws.RP8ActivateUser(rha_eid, pwd_eid))

            ret.GotData = (ret.UserData.Length > 0)
            ' Activation needs both a zero error code and non-empty user data.
            ret.Activated = ((ws.SKInfoHeaderValue.ErrCode = 0) And ret.GotData)

            ' Checked first, so error code 2 always gives the credentials message even when data
            ' came back; then empty data gives the profile message, and any other non-zero code
            ' gives the credentials message.
            If ws.SKInfoHeaderValue.ErrCode = 2 Then
                ret.Message = "Account activation failed for the credentials entered."
            Else
                If Not ret.GotData Then
                    ret.Message = "Failed to acquire user profile data. Contact customer support for resolution."
                Else
                    If Not ret.Activated Then
                        ret.Message = "Account activation failed for the credentials entered."
                    Else
                        ret.Message = ""
                    End If
                End If

            End If


        Catch ex As Exception

            ' Any exception from the header setup or the service call is reported as the server
            ' being unreachable.
            ret.GotData = False
            ret.Activated = False

			ret.Message = "The Brightline Activation Server is either not available, or an error was encountered while attempting to connect. Try again later, or call Brightline support if the problem persists."

			If gflgLoggingOn Then gobjLog.WriteEntry(ex, Nothing)

		End Try

		Try
			CloseStatusForm()
		Catch ex As Exception
		End Try

		ret.HomeMode = pActData.HomeMode

		Return ret

	End Function

	''' <summary>
	''' Checks the passed credentials against the service that ResolveWebService gives for the
	''' current user's RHAID; pURL appears only in the logged fields. Any failure shows a message
	''' box and returns False.
	''' </summary>
	Function ValidateCredentials(ByVal pURL As String, ByVal pRHAID As String, ByVal pPWD As String) As Boolean

		Dim rha_eid As String = ""
		Dim pwd_eid As String = ""

		rha_eid = Encrypt(pRHAID)
		pwd_eid = Encrypt(pPWD)


		Try
			ShowStatusForm(0, "Validating credentials at server...")
		Catch ex As Exception
		End Try


		'---------------------------------------------------------------
		' Attempt to validate the RHAID and password at the server
		'----------------------------------------------------------------
		Dim retVal As Boolean = False
		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader

		Dim errMsg As String = ""
		Dim lvnFields As SkateLib.LoggerFieldValues

		Try

            ws = ResolveWebService(gobjCurrentUser.RHAID)
            retVal = ws.ValidateCredentials(rha_eid, pwd_eid)

        Catch ex As Exception

            MessageBox.Show("The Brightline Activation Server is either not available, or an error was encountered while attempting to connect. Try again later, or call Brightline support if the problem persists.", "GaltaTec Server Unavailable")

			If gflgLoggingOn Then
				lvnFields = New SkateLib.LoggerFieldValues
				lvnFields.Add("URL", pURL)
				gobjLog.WriteEntry(ex, lvnFields)
			End If


			retVal = False


		End Try

		Try
			CloseStatusForm()
		Catch ex As Exception
		End Try

		Return retVal

	End Function


	''' <summary>
	''' Reports a user poll as due when more minutes than the mode's check frequency have passed
	''' since gdtDateUserPolled. With a frequency of 30, a poll 30 minutes ago gives False and one
	''' 31 minutes ago gives True.
	''' </summary>
	Function CheckUserPollDate() As Boolean

		If gobjSettings.CommunalMode Then
			If DateDiff(DateInterval.Minute, gdtDateUserPolled, Now) > gobjSettings.CommunalUserCheckFrequency Then
				Return True
			Else
				Return False
			End If
		Else
			If DateDiff(DateInterval.Minute, gdtDateUserPolled, Now) > gobjSettings.SingleUserCheckFrequency Then
				Return True
			Else
				Return False
			End If

		End If

	End Function


    Delegate Sub InitCaptureDelegate(ByVal filePath As String)
    ''' <summary>
    ''' Marshals the write onto the UI thread; Invoke blocks the calling thread until the UI thread
    ''' has set the text.
    ''' </summary>
    Sub InitCapture(ByVal filePath As String)

        If mainForm.txtIniCapture.InvokeRequired Then
            mainForm.txtIniCapture.Invoke(New InitCaptureDelegate(AddressOf InitCapture), New Object() {filePath})
        Else
            mainForm.txtIniCapture.Text = filePath
        End If

    End Sub

    Delegate Sub PollTNBlocksDelegate()
    Delegate Sub PollUserDataDelegate()

    Delegate Sub ProcessCaptureDelegate(ByVal pGroupFilePath As String)
    ''' <summary>
    ''' Handles a newly captured group file: it starts a track-number poll, remembers the capture
    ''' folder, and opens a new capture dialog unless the open one is in append mode. Single-user
    ''' clients whose user is not valid get a message, have the new package's files cleared, and get
    ''' no dialog. Any exception is logged and the user is told the document will not be saved.
    ''' </summary>
    Sub ProcessCapture(ByVal pGroupFilePath As String)

        Dim flgNewDialog As Boolean = False
        Dim createDialog As frmDialog
        Dim currItem As SkateLib.SkatePackage

        Dim groupDir As String = ""

        Dim pft As New basMain.PollTNBlocksDelegate(AddressOf PollTNBlocks)

        pft.BeginInvoke(Nothing, Nothing)


        groupDir = SkateLib.Utilities.GetDirectory(pGroupFilePath)

        ' The settings are saved only when the folder changes, so repeated captures from the same
        ' folder do not rewrite the config.
        If (groupDir.Length > 0) And (groupDir <> gobjSettings.BlackIceDirectory) Then
            gobjSettings.BlackIceDirectory = groupDir
            gobjSettings.Save()
        End If

        Try

            '------------------------------------
            ' Check for open dialogs
            '------------------------------------
            If Not gobjDiagForm Is Nothing Then
                ' In append mode nothing more happens here; the existing dialog is left as it is.
                If Not gobjDiagForm.AppendMode Then
                    flgNewDialog = True
                End If
            Else
                flgNewDialog = True
            End If

            '---------------------------------------------
            ' Instantiate new dialogs as needed
            '---------------------------------------------
            If flgNewDialog Then

                currItem = New SkateLib.SkatePackage(gobjSettings.WorkingFolder, gobjLog)

                ' Not binds tighter than And, so this reads (not a valid user) and (not communal);
                ' communal clients never take this branch.
                If Not gobjCurrentUser.ValidUser And Not gobjSettings.CommunalMode Then
                    Dim msg As String = ""

                    CloseStatusForm()
                    msg = "The current user is not listed as a valid GaltaTec user. If you feel this message is in error contact your Brightline Customer Support Representative. Otherwise, log into Brightline Tracker and perform the GaltaTec installation."
                    MessageBox.Show(msg, "Not a Valid User", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ClearPackageFiles(currItem)

                    ' The printer is reset on both the reject path and the normal path.
                    ResetDefaultPrinter()
                    Exit Sub
                End If

                '--------------------------------------------------
                ' Reset the default printer to the current user
                '--------------------------------------------------
                ResetDefaultPrinter()


                currItem.RHAID = gobjCurrentUser.RHAID
                currItem.RHAName = gobjCurrentUser.RHAName

                createDialog = New frmDialog

                ' The saved size is applied only when both dimensions are positive; otherwise the
                ' form's designed size stays.
                If (gobjCurrentUser.CaptureDialogWidth > 0) And (gobjCurrentUser.CaptureDialogHeight > 0) Then
                    createDialog.Height = gobjCurrentUser.CaptureDialogHeight
                    createDialog.Width = gobjCurrentUser.CaptureDialogWidth
                End If

                ' Stored before Show so any later capture sees this dialog and its AppendMode.
                gobjDiagForm = createDialog

                gobjDiagForm.Show()
                gobjDiagForm.Activate()
                gobjDiagForm.BringToFront()

                ' InitializeDialog runs after Show, on a dialog that is already visible.
                gobjDiagForm.InitializeDialog(currItem)

            End If


        Catch ex As Exception

            gobjLog.WriteEntry(ex, Nothing)

            MessageBox.Show("An unexpected error was encountered during document capture; the document will not be saved to the indicated server.", "GaltaTec")

        End Try

    End Sub


    ''' <summary>
    ''' Deletes files whose names begin with "AAA" from the capture folder. Each delete has its own
    ''' Try, so one locked file does not stop the rest, and a missing folder ends silently. Main
    ''' calls it after the instance check, so a second launch exits before touching these files.
    ''' </summary>
    Sub ClearCaptureOrphans()

        Dim capturePath As String = SkateLib.Utilities.EnsureBackSlash(gobjSettings.BlackIceDirectory)
        Dim captureQueue() As String
        Dim captureID As Integer = 0
        Dim captureFile As String = ""


        Try

            captureQueue = System.IO.Directory.GetFiles(capturePath)

            If captureQueue.Length = 0 Then Exit Sub


            For captureID = 0 To captureQueue.Length - 1

                Try

                    captureFile = System.IO.Path.GetFileName(captureQueue(captureID))

                    If captureFile.StartsWith("AAA") Then
                        System.IO.File.Delete(captureQueue(captureID))
                    End If

                Catch ex As Exception
                End Try

            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Closes every form in DialogCollection.Forms; an exception ends the loop and is logged, which
    ''' can leave later dialogs open.
    ''' </summary>
    Sub CloseDialogs()


        Dim dlg As Form

        Try

            For Each dlg In DialogCollection.Forms
                dlg.Close()
            Next


        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try


    End Sub


    ''' <summary>
    ''' Treats every form in the collection as a capture dialog, redraws it and activates it; a form
    ''' of another type fails the conversion, which ends the loop and is logged.
    ''' </summary>
    Sub UpdateDialogs()


        Dim dlg As Form
        Dim cDlg As frmDialog

        Try


            For Each dlg In DialogCollection.Forms
                cDlg = dlg
                cDlg.InitializeDisplay()
                cDlg.Activate()
            Next


        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try


    End Sub

	Delegate Sub UploadPackageDelegate(ByVal pPackageFilePath As String, ByVal pIsFailover As Boolean)
	<System.Runtime.Remoting.Messaging.OneWayAttribute()> _
	Sub UploadPackage(ByVal pPackageFilePath As String, ByVal pIsFailOver As Boolean)

		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader

		Dim flgSuccess As Boolean = False
		Dim errMsg As String = ""
		Dim tnFromName As String = ""
		Dim failoverPath As String = ""

		Dim currPack As SkateLib.SkatePackage
		Dim pft As PollTNBlocksDelegate

		Dim tns As String = ""

		Dim lvnFields As SkateLib.LoggerFieldValues

		'-----------------------------------------------------
		' Instantiate a new SkatePackage item from the file
		' path passed in.  Read the package payload into a
		' string variable for transmission
		'-----------------------------------------------------
		Try

            ' Decrypts the file on disk, not just in memory, so the failure path below must
            ' encrypt it again.
            basUtilities.DecryptFile(pPackageFilePath)

            currPack = New SkateLib.SkatePackage(gobjSettings.WorkingFolder, pPackageFilePath, gobjLog)

			Dim sr As New System.IO.StreamReader(currPack.PackageFilePath)

			tns = sr.ReadToEnd()
			sr.Close()

		Catch ex As Exception

			tns = ""

			If gflgLoggingOn Then
				lvnFields = New SkateLib.LoggerFieldValues
				lvnFields.Add("Package File", pPackageFilePath)
				If currPack IsNot Nothing Then lvnFields.Add("TrackNo", currPack.TrackNo.ToString)
				gobjLog.WriteEntry(ex, lvnFields)
			End If

		End Try

		'---------------------------------------------------
		' Attempt to send the package file to the server
		'---------------------------------------------------
		Try

			ws = ResolveWebService(gobjCurrentUser.RHAID)

			' An empty payload, including one left by a read failure above, counts as a failed
			' upload without calling the service, so the file ends up in the failover folder.
			If tns.Length > 0 Then
                tns = basUtilities.Encrypt(tns)
                flgSuccess = ws.UploadPackage(tns)
			Else
				flgSuccess = False
			End If

		Catch ex As Exception


			flgSuccess = False

			If gflgLoggingOn Then
				lvnFields = New SkateLib.LoggerFieldValues
				lvnFields.Add("URL", gobjCurrentUser.WSURL)
				lvnFields.Add("Package File", pPackageFilePath)
				If currPack IsNot Nothing Then lvnFields.Add("TrackNo", currPack.TrackNo.ToString)
				gobjLog.WriteEntry(ex, lvnFields)
			End If

		End Try

		'----------------------------------------------------------------
		' If the transmission succeeded, then delete the files,
		' otherwise move the file to the Failover folder for
		' resending at a later time, as configured within the
		' application config files
		'----------------------------------------------------------------
		If flgSuccess Then

            lvnFields = New SkateLib.LoggerFieldValues
            lvnFields.Add("TrackNo", currPack.TrackNo.ToString)
            gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.INFORMATION, "Package uploaded successfully.", 0, Nothing)

			ClearPackageFiles(currPack)


			currPack = Nothing

		Else

            lvnFields = New SkateLib.LoggerFieldValues
            If currPack IsNot Nothing Then lvnFields.Add("TrackNo", currPack.TrackNo.ToString)
            gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.INFORMATION, "Package upload failed.", 0, Nothing)

			'---------------------------------------------------
			' Move the failed package file to the Failover folder
			'---------------------------------------------------
			failoverPath = gobjSettings.FailureDir & If(currPack IsNot Nothing, currPack.PackageFileName, IO.Path.GetFileName(pPackageFilePath))

			Try
                ' The upload decrypted the file in place; it is encrypted again for the retry,
                ' which decrypts it once more.
                basUtilities.EncryptFile(pPackageFilePath)
                ' A file resent from the failover folder already sits at failoverPath, so it is
                ' left where it is, encrypted again.
                If pPackageFilePath <> failoverPath Then
                    IO.File.Move(pPackageFilePath, failoverPath)
                End If
			Catch ex As Exception

				If gflgLoggingOn Then
					lvnFields = New SkateLib.LoggerFieldValues
					lvnFields.Add("Package File", pPackageFilePath)
					lvnFields.Add("Failure Path", failoverPath)
					If currPack IsNot Nothing Then lvnFields.Add("TrackNo", currPack.TrackNo.ToString)
					gobjLog.WriteEntry(ex, lvnFields)
				End If

			Finally

			End Try

		End If

		If Not flgSuccess Then
			' Only fresh uploads alert the user; failover resends fail silently apart from the
			' log.
			If Not pIsFailOver Then
				ShowAlert()
			End If
        End If
		' Started after each upload so blocks used by this package can be refilled.
		pft = New PollTNBlocksDelegate(AddressOf PollTNBlocks)
		pft.BeginInvoke(Nothing, Nothing)

	End Sub

	''' <summary>
	''' Loads the user's XML file from the users folder and takes the next track number for the
	''' given server; it returns 0 when the file does not load or when any exception is logged.
	''' </summary>
	Function GetCommunalTrackNo(ByVal pRHAID As String, ByVal pServerID As Integer) As Integer

		Dim usrPath As String = gobjSettings.UsersDirectory & pRHAID & ".xml"
		Dim usrObj As cUser

		Dim ret As Integer = 0

		Try

			usrObj = New cUserCommunal()

			If usrObj.LoadFile(usrPath) Then
				ret = usrObj.ServerList.ItemByServerID(pServerID).TrackNoList.GetNextTrackNo()
			End If

		Catch ex As Exception

			gobjLog.WriteEntry(ex, Nothing)

		End Try

		Return ret

	End Function

    ''' <summary>
    ''' Deletes each document's files, then the package image, then the package file. File.Delete
    ''' does not throw for a missing file, but the final delete is outside a Try, so an error there
    ''' reaches the caller.
    ''' </summary>
    Sub ClearPackageFiles(ByRef skateItem As SkateLib.SkatePackage)


        Dim ndx As Integer = 0
        Dim currDoc As SkateLib.CaptureDoc


        For ndx = 0 To skateItem.DocumentList.Count - 1
            currDoc = skateItem.DocumentList.Item(ndx)
            ClearDocFiles(currDoc)
        Next

        Try
            IO.File.Delete(skateItem.ImageFilePath)
        Catch ex As Exception

        End Try

        IO.File.Delete(skateItem.PackageFilePath)


    End Sub

    ''' <summary>
    ''' Deletes the image and its .txt and .grp siblings, so C:\cap\doc1.tif also removes doc1.txt
    ''' and doc1.grp; On Error Resume Next lets each delete run even if an earlier one throws.
    ''' </summary>
    Sub ClearDocFiles(ByRef pDoc As SkateLib.CaptureDoc)
        On Error Resume Next

        Dim txtFile As String = IO.Path.ChangeExtension(pDoc.ImageFilePath, "txt")
        Dim grpFile As String = IO.Path.ChangeExtension(pDoc.ImageFilePath, "grp")

        IO.File.Delete(pDoc.ImageFilePath)
        IO.File.Delete(txtFile)
        IO.File.Delete(grpFile)

    End Sub

    ''' <summary>
    ''' Refills track-number blocks: in single-user mode only for the current user, in communal mode
    ''' for every user file in the users folder. The lock makes only the check and set of
    ''' gflgPollingTN atomic, so a second caller returns at once while a poll runs.
    ''' </summary>
    Sub PollTNBlocks()

        Dim objUser As cUser
        Dim strUserFiles() As String
        Dim mIndex As Integer = 0


        Try

            SyncLock mTNPollLock
                If gflgPollingTN Then Exit Sub

                gflgPollingTN = True
            End SyncLock

            '--------------------------------------------------------------------
            ' If this is not a communal client then verify if the current user 
            ' has enough TrackNo blocks; if he/she does move on and exit.
            ' Otherwise attempt to validate the status of all users, and query
            ' the corporate site for TrackNo blocks for any who are running
            ' low.
            '--------------------------------------------------------------------
            If Not gobjSettings.CommunalMode Then
                GetTNBlocks(gobjCurrentUser)
                gflgPollingTN = False
                Exit Sub
            End If

            Try
                strUserFiles = System.IO.Directory.GetFiles(gobjSettings.UsersDirectory, "*.xml")
            Catch ex As Exception
                gobjLog.WriteEntry(ex, Nothing)
                gflgPollingTN = False
                Exit Sub
            End Try

            If strUserFiles.Length = 0 Then
                gflgPollingTN = False
                Exit Sub
            End If

            ' Each file is loaded into a new communal user and refilled on its own; an exception
            ' from one ends the loop, and the outer handler logs it and clears the flag.
            For mIndex = 0 To strUserFiles.Length - 1
                objUser = New cUserCommunal
                objUser.LoadFile(strUserFiles(mIndex))
                GetTNBlocks(objUser)
            Next

            gflgPollingTN = False

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
            gflgPollingTN = False
        End Try


    End Sub

	''' <summary>
	''' For each of the user's servers holding fewer track numbers than MinTrackNoCount, downloads
	''' one block and adds it. With a minimum of 10, a server holding 3 gets a block and one holding
	''' 10 does not; an empty download is logged as a warning and the loop goes on.
	''' </summary>
	Sub GetTNBlocks(ByRef pUser As cUser)

		Dim lvnFields As SkateLib.LoggerFieldValues

		Dim mIdx As Integer = 0
		Dim currServers As cServerList = pUser.ServerList
		Dim currServer As cServer
		Dim serverCount As Integer = currServers.Count
		Dim tnBlock As String = ""

		If serverCount > 0 Then

			For mIdx = 0 To serverCount - 1

				currServer = currServers.Item(mIdx)

				If currServer.TrackNoList.Count < gobjSettings.MinTrackNoCount Then
					tnBlock = DownloadTNBlock(pUser, currServer.ServerID)
					If tnBlock.Length > 0 Then
						currServer.TrackNoList.AddBlock(tnBlock, False)
					Else
                        gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.WARNING, "TN block downloaded failed for server " & currServer.ServerID.ToString, 0, Nothing)
                    End If
					tnBlock = ""
				Else
				End If

			Next

		End If

	End Sub

	''' <summary>
	''' Refreshes user data when the poll interval has passed: in single-user mode for the current
	''' user, in communal mode for every user file. gdtDateUserPolled is updated only when a pass
	''' completes, so a failed folder listing leaves the poll still due on the next call.
	''' </summary>
	Sub PollUserData()

        Dim objUser As cUser
		Dim strUserFiles() As String
		Dim mIndex As Integer = 0

		' Returns at once while another user-data poll is running.
		If gflgPollingUser Then Exit Sub


		gflgPollingUser = True

		If Not CheckUserPollDate() Then
			gflgPollingUser = False
			Exit Sub
		End If

		If Not gobjSettings.CommunalMode Then
			GetUserData(gobjCurrentUser)
			gdtDateUserPolled = Now
			gflgPollingUser = False
			Exit Sub
		End If


        Try
            strUserFiles = System.IO.Directory.GetFiles(gobjSettings.UsersDirectory, "*.xml")
        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
            gflgPollingUser = False
            Exit Sub
        End Try


		If strUserFiles.Length = 0 Then
			gflgPollingUser = False
			Exit Sub
		End If

		For mIndex = 0 To strUserFiles.Length - 1
			objUser = New cUserCommunal
			objUser.LoadFile(strUserFiles(mIndex))
			GetUserData(objUser)
        Next

        gdtDateUserPolled = Now
        gflgPollingUser = False

	End Sub
	
	''' <summary>
	''' Forces a user-data refresh. It backs out only when a poll is running and one is also due, so
	''' a running poll that is not yet due does not stop it. Every exit clears gflgUpdatingProfile;
	''' the single-user path does not update gdtDateUserPolled.
	''' </summary>
	Sub PollUserDataOverride()

		Dim objUser As cUser
		Dim strUserFiles() As String
		Dim mIndex As Integer = 0


		If gflgPollingUser And CheckUserPollDate() Then
			gflgUpdatingProfile = False
			Exit Sub
		End If


		gflgPollingUser = True


		If Not gobjSettings.CommunalMode Then
			GetUserData(gobjCurrentUser)
			gflgPollingUser = False
			gflgUpdatingProfile = False
			Exit Sub
		End If

		Try
			strUserFiles = System.IO.Directory.GetFiles(gobjSettings.UsersDirectory, "*.xml")
		Catch ex As Exception
			gobjLog.WriteEntry(ex, Nothing)
			gflgPollingUser = False
			gflgUpdatingProfile = False
			Exit Sub
		End Try

		If strUserFiles.Length = 0 Then
			gflgPollingUser = False
			gflgUpdatingProfile = False
			Exit Sub
		End If

		For mIndex = 0 To strUserFiles.Length - 1
			objUser = New cUserCommunal
			objUser.LoadFile(strUserFiles(mIndex))
			GetUserData(objUser)
		Next

		gflgPollingUser = False
		gdtDateUserPolled = Now
		gflgUpdatingProfile = False

	End Sub


	''' <summary>
	''' Fetches the user's data from their service and, when the decrypted reply is non-empty,
	''' passes it to Update with the user's existing login name and pass phrase. An empty reply or
	''' any exception leaves the user unchanged, and nothing is logged.
	''' </summary>
	Sub GetUserData(ByRef pUser As cUser)

		Dim data As String
		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader
		Dim flgSuccess As Boolean = False

		Dim lvnFields As SkateLib.LoggerFieldValues

		Try
			ws = ResolveWebService(pUser.RHAID)

            data = Decrypt(ws.RP8GetUserData(Encrypt(pUser.RHAID)))

            flgSuccess = (data.Length > 0)

        Catch ex As Exception
			flgSuccess = False
		End Try

		If flgSuccess Then pUser.Update(data, pUser.LoginName, pUser.PassPhrase, True)

	End Sub

	''' <summary>
	''' Serializes the note to XML, encrypts it, and sends it with the operation and server ID, both
	''' unencrypted; it returns the service's result, or False after logging an exception.
	''' </summary>
	Function UpdateCoversheetNote(ByRef pNote As SkateLib.cNote, ByVal pOp As String, ByVal pServerID As Integer) As Boolean

		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader
		Dim flgSuccess As Boolean = False
		Dim lvnFields As SkateLib.LoggerFieldValues

		Try

			ws = ResolveWebService(gobjCurrentUser.RHAID)

			flgSuccess = ws.UpdateCoversheetNote(Encrypt(pNote.GetXMLOutput), pOp, pServerID)


        Catch ex As Exception

			flgSuccess = False

			If gflgLoggingOn Then
				lvnFields = New SkateLib.LoggerFieldValues
				lvnFields.Add("Server ID", pServerID.ToString)
				gobjLog.WriteEntry(ex, lvnFields)
			End If

		End Try


		Return flgSuccess


	End Function

	''' <summary>
	''' Returns the decrypted block text for one server, or "" after logging an exception;
	''' GetTNBlocks treats "" as a failed download.
	''' </summary>
	Function DownloadTNBlock(ByRef pUser As cUser, ByVal pServerID As Integer) As String

		Dim ret As String = ""
		Dim ws As SkateClient.SkateServices.SkateServices
		Dim hdr As SkateClient.SkateServices.SKInfoHeader

		Dim flgSuccess As Boolean = False
		Dim lvnFields As SkateLib.LoggerFieldValues

		Try

            ws = ResolveWebService(pUser.RHAID)
            ret = Decrypt(ws.GetTNBlock(Encrypt(pUser.RHAID), pServerID))

        Catch ex As Exception

			ret = ""

			If gflgLoggingOn Then
				lvnFields = New SkateLib.LoggerFieldValues
				lvnFields.Add("Server ID", pServerID.ToString)
				gobjLog.WriteEntry(ex, lvnFields)
			End If

		End Try

		Return ret


	End Function

	''' <summary>
	''' Reuses the status window or creates it. An empty caption falls back to the default title,
	''' and a page of 0 or less blanks the page label; for example, (0, "Activating account...")
	''' shows no page number and uses the caption as the title.
	''' </summary>
	Sub ShowStatusForm(ByVal pPage As Integer, ByVal pCaption As String)

		Try

			If statusForm Is Nothing Then
				statusForm = New frmStatus
			End If

			statusForm.lblCaption.Text = pCaption

			If pCaption.Length = 0 Then
				statusForm.Text = "Capture Status"
			Else
				statusForm.Text = pCaption
			End If

			If pPage > 0 Then
				statusForm.lblPage.Text = pPage.ToString
            Else
                statusForm.lblPage.Text = ""
            End If


            statusForm.Show()
			statusForm.Activate()
			' Refresh paints the window at once; the callers here go straight into blocking web
			' service calls on the same thread, so without it the window could stay unpainted.
			statusForm.Refresh()

		Catch ex As Exception
			gobjLog.WriteEntry(ex, Nothing)
		End Try

	End Sub

	Sub CloseStatusForm()

		Try
			If Not (statusForm Is Nothing) Then
				statusForm.Close()
				' A closed modeless form is disposed, so the field is cleared to make the next
				' ShowStatusForm build a fresh one.
				statusForm = Nothing
			End If
		Catch ex As Exception
			gobjLog.WriteEntry(ex, Nothing)
		End Try

	End Sub

	''' <summary>
	''' Creates the named mutex owned by this process; created is False when another process already
	''' holds that name. Without a Global\ prefix the name is scoped to the current session, so
	''' copies running in other sessions are not detected.
	''' </summary>
	Public Function PrevInstance() As Boolean

		Dim created As Boolean = False

		Try

			mPrevInstance = New System.Threading.Mutex(True, "GaltaTec", created)
			If created Then
				Return False
			Else
				MessageBox.Show("A copy of GaltaTec is already running; exiting.", "GaltaTec")
				Return True
			End If


		Catch ex As Exception

			MessageBox.Show("GaltaTec encountered an unexpected error on startup; exiting.", "GaltaTec")
			Return True

		End Try

	End Function

#Region " DLL Declarations "

	''' <summary>
	''' The values GetOSVersion returns; 0 stands for an unrecognized version.
	''' </summary>
	Public Const WIN_2000 As Integer = 1
	Public Const WIN_XP As Integer = 2
	Public Const WIN_VISTA As Integer = 3
	Public Const WIN_7 As Integer = 4

	Public Const CAPTUREMODE_DEFAULT As Integer = 0
	Public Const CAPTUREMODE_TEXT As Integer = 1
	Public Const CAPTUREMODE_WEB As Integer = 2

	Public Const ERRC_H1_MESSAGE As String = "GaltaTec encountered an internal error (ERRC H1) and the capture cannot be completed as requested. Please restart GaltaTec and try your capture again." & vbNewLine & vbNewLine _
			& "If the problem persists, contact Brightline support at support@brightline.example."


#End Region

End Module
