' Runs a hidden form that owns the tray icons and their context menu, and sends tray clicks to
' scanning, photo capture, login, resolution, capture-mode and settings actions. Three timers
' drive the background work: one moves failed package files into the working folder and hands each
' to an asynchronous upload, one starts the user and block polls, and one counts idle minutes in
' communal mode so that the ActivityLapse setter can log the user out. A printer-capture COM
' object raises document and page events that feed ProcessCapture and the shared diagnostic
' dialog. Shared state lives in globals such as gobjSettings, gobjCurrentUser and gobjTwain, and
' in g-prefixed busy flags that stop a scan, poll or profile update from starting twice.
' ResolveMenuState rebuilds the menu's visibility, enabled and check marks from these globals
' whenever the menu opens or the login changes.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Bitmap
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Threading.Thread
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.forms
Imports System.io
Imports System.io.Path
Imports System.io.Directory
Imports System.io.File
Imports System.Text.RegularExpressions
Imports System.Xml

Imports SkateLib
Imports SkateLib.cConstants

Imports AForge.Video.DirectShow
Imports AForge.Video

Imports LandaRen.GaltaTec.PatientFrameControl

Imports SkateLib.Utilities
Imports SkateLib.Utilities.Encryption
Imports System.Web.Services

''' <summary>
''' The form stays hidden, and its tray icons are the user interface. Every handler that reacts to
''' the user sets ActivityLapse to 0, which restarts the communal idle count.
''' </summary>
Public Class frmMain

#Region " Member Definitions "

    ''' <summary>
    ''' Each index is both the slot in mMenuItems and the item's position in the tray menu, because
    ''' the whole array is passed to the ContextMenu constructor in that order. Inserting an item
    ''' means renumbering every later constant and MENU_MAXINDEX.
    ''' </summary>
    Private Const MENUITEM_ABOUT As Integer = 0
    Private Const MENUITEM_HELP As Integer = 1
    Private Const MENUITEM_TELLUS As Integer = 2
    Private Const MENUITEM_ABOUTSEPBAR As Integer = 3
    Private Const MENUITEM_LOGIN As Integer = 4
    Private Const MENUITEM_UPDATE As Integer = 5
    Private Const MENUITEM_LOGINSEPBAR As Integer = 6
    Private Const MENUITEM_LOWRES As Integer = 7
    Private Const MENUITEM_MEDRES As Integer = 8
    Private Const MENUITEM_HIRES As Integer = 9
    Private Const MENUITEM_FINERES As Integer = 10
    Private Const MENUITEM_CUSTOMRES As Integer = 11
    Private Const MENUITEM_RESSEPBAR As Integer = 12
    Private Const MENUITEM_CAPTUREMODE As Integer = 13
    Private Const MENUITEM_CAPTURESEPBAR As Integer = 14
    Private Const MENUITEM_SETTINGS As Integer = 15
    Private Const MENUITEM_USERSETTINGS As Integer = 16
    Private Const MENUITEM_SETTINGSSEPBAR As Integer = 17
    Private Const MENUITEM_SCAN As Integer = 18
    Private Const MENUITEM_CAMERA As Integer = 19
    Private Const MENUITEM_SCANSEPBAR As Integer = 20
    Private Const MENUITEM_EXIT As Integer = 21
    ''' <summary>
    ''' VB array bounds are inclusive, so an upper bound of 21 gives 22 slots, one per constant
    ''' above.
    ''' </summary>
    Private Const MENU_MAXINDEX As Integer = 21

    ''' <summary>
    ''' Slots in mMenuItemsCaptureMode, added in this order as the children of the Capture Mode
    ''' item.
    ''' </summary>
    Private Const MENUITEMCAPTUREMODE_DEFAULT As Integer = 0
    Private Const MENUITEMCAPTUREMODE_TEXT As Integer = 1
    Private Const MENUITEMCAPTUREMODE_WEB As Integer = 2
    Private Const MENUCAPTUREMODE_MAXINDEX As Integer = 2

    ''' <summary>
    ''' Set after the first package-poll tick so that the scan balloon tip appears only once per
    ''' run.
    ''' </summary>
    Private mflgScanTipDisplayed As Boolean = False

    ''' <summary>
    ''' WithEvents lets mobjSysTrayMenu_Popup refresh the menu each time it opens.
    ''' </summary>
    Private WithEvents mobjSysTrayMenu As ContextMenu
    ''' <summary>
    ''' Assigning this field, through CurrentUser, joins its LoginChanged event to
    ''' mobjUser_LoginChanged.
    ''' </summary>
    Private WithEvents mobjUser As cUser

    Private mMainIcon As System.Drawing.Icon = New System.Drawing.Icon(GetType(frmMain).Assembly.GetManifestResourceStream("SkateClient.GaltaTec Icon_32.ico"))
    Private mOffIcon As System.Drawing.Icon = New System.Drawing.Icon(GetType(frmMain).Assembly.GetManifestResourceStream("SkateClient.GaltaTec Icon_32.ico"))
    Private mScanIcon As System.Drawing.Icon = New System.Drawing.Icon(GetType(frmMain).Assembly.GetManifestResourceStream("SkateClient.GaltaTec Scan Icon_32.ico"))

    ''' <summary>
    ''' Filled by InitializeSysTray; ResolveMenuState and the resolution handlers reach items by the
    ''' MENUITEM_ constants.
    ''' </summary>
    Private mMenuItems(MENU_MAXINDEX) As MenuItem
    Private mMenuItemsCaptureMode(MENUCAPTUREMODE_MAXINDEX) As MenuItem

    Private mflgUpdatingPrinter As Boolean = False

    ''' <summary>
    ''' Idle ticks since the last user action, read and written only through ActivityLapse so that
    ''' the timeout check runs on every change.
    ''' </summary>
    Private mintActivityLapse As Integer = 0

    ''' <summary>
    ''' Created late-bound in InitializePrintCapture; if creation fails it stays Nothing and no
    ''' print events arrive.
    ''' </summary>
    Dim mobjPDFPrinter As BIPRNDRVLib.BiPrnDrv

    Private mintSplashStep As Integer = 0

#End Region

#Region " Class Construction "

    ''' <summary>
    ''' InitializeSysTray reads gobjSettings and gobjCurrentUser, so both globals must exist before
    ''' this form is constructed.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Hide()
        ' The tray is built here, before Initialize runs, so the icon appears while the form stays
        ' hidden.
        Call InitializeSysTray()

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Writing this property also enforces the communal timeout, so callers always go through the
    ''' property and not the field.
    ''' </summary>
    Public Property ActivityLapse() As Integer
        Get
            Return mintActivityLapse
        End Get

        Set(ByVal Value As Integer)
            mintActivityLapse = Value

            ' The check runs on every write, including a reset to 0, so a CommunalTimeout of 0 or
            ' less logs the user out at once. While the count stays at or above the limit, every
            ' tick calls Logout again; the count goes back down only when some handler assigns 0.
            Select Case mintActivityLapse
                Case Is >= gobjSettings.CommunalTimeout
                    ' Time to log out of communal mode.

                    gobjCurrentUser.Logout()

            End Select

        End Set

    End Property

    ''' <summary>
    ''' Setting this swaps which cUser instance raises LoginChanged into this form.
    ''' </summary>
    Public Property CurrentUser() As cUser
        Get
            Return mobjUser
        End Get
        Set(ByVal Value As cUser)
            mobjUser = Value
        End Set
    End Property

#End Region

#Region " Methods/Functions "

    ''' <summary>
    ''' Moves every .xml file in FailureDir into WorkingFolder and hands each one to UploadPackage
    ''' on a thread-pool thread. Only the last file of the batch gets False as the second argument.
    ''' For example, with three files, indexes 0 and 1 are sent with True and index 2 with False.
    ''' </summary>
    Private Sub PollPackages()
        Dim lintCounter As Integer
        Dim lstrFileName As String
        Dim lstrFile As String
        Dim lstrSourceFile As String
        Dim lstrWorkingFile As String
        Dim lintCount As Integer
        Dim lintFinalCount As Integer
        Dim lobjLoggerValues As LoggerFieldValues
        Dim lobjUploadPackage As UploadPackageDelegate

        ' The timer can tick again while an earlier pass is still running, so a second pass
        ' returns at once. The flag covers only the moving and queuing; the uploads themselves may
        ' still be running after Finally clears it.
        If gflgPollingPackages = True Then Exit Sub

        gflgPollingPackages = True

        Try

            lstrSourceFile = ""
            lstrFileName = ""
            lstrWorkingFile = ""

            lintCounter = 0

            ' Package any orphaned printer images
            Dim larrFiles() As String = Directory.GetFiles(gobjSettings.FailureDir, "*.xml")

            ' An empty folder skips the loop, so nothing is uploaded and the flag is simply
            ' cleared.
            If larrFiles.Length > 0 Then

                lintCount = larrFiles.Length
                lintFinalCount = lintCount - 1

                For lintCounter = 0 To (lintCount - 1)
                    lstrFile = larrFiles(lintCounter)

                    lstrSourceFile = lstrFile
                    lstrFileName = Utilities.GetFilename(lstrFile)
                    ' Plain concatenation adds no separator, so WorkingFolder must end with a path
                    ' separator.
                    lstrWorkingFile = gobjSettings.WorkingFolder & lstrFileName

                    ' We should not have to worry about failed file deletes, as this is the only instance when a file will exist
                    ' in the working folder.

                    If System.IO.File.Exists(lstrWorkingFile) Then System.IO.File.Delete(lstrWorkingFile)
                    ' File.Move throws when the destination exists, which is why any leftover copy
                    ' is deleted first. A failure here is caught by the outer handler and ends the
                    ' whole pass, so the remaining files wait for the next tick.
                    System.IO.File.Move(lstrSourceFile, lstrWorkingFile)

                    ' Start a background thread to deal with the upload.
                    '

                    Try
                        ' BeginInvoke returns at once and the delegate is never passed to
                        ' EndInvoke. An exception thrown inside UploadPackage therefore does not
                        ' reach this Catch; this Catch sees only failures in starting the call.
                        If lintCounter = lintFinalCount Then
                            ' Final package
                            lobjUploadPackage = New UploadPackageDelegate(AddressOf UploadPackage)
                            lobjUploadPackage.BeginInvoke(lstrWorkingFile, False, Nothing, Nothing)
                        Else
                            lobjUploadPackage = New UploadPackageDelegate(AddressOf UploadPackage)
                            lobjUploadPackage.BeginInvoke(lstrWorkingFile, True, Nothing, Nothing)
                        End If
                    Catch e As Exception
                        lobjLoggerValues = New LoggerFieldValues
                        lobjLoggerValues.Add("Package File", lstrSourceFile)
                        gobjLog.WriteEntry(e, lobjLoggerValues)
                    End Try

                Next

            End If

        Catch ex As Exception
            ' Outer failures, such as a missing FailureDir, are logged and the pass ends; Finally
            ' still clears the flag so that later ticks can retry.
            gobjLog.WriteEntry(ex, Nothing)
        Finally
            gflgPollingPackages = False
        End Try

    End Sub

    ''' <summary>
    ''' Builds the main tray icon, the scan tray icon and the full context menu. Any exception is
    ''' dropped, so a partial failure can leave some menu slots as Nothing; ResolveMenuState then
    ''' runs inside its own handler.
    ''' </summary>
    Private Sub InitializeSysTray()

        Try

            ' In communal mode nobody is logged in at start-up, so the off icon and the no-user
            ' text are shown until LoginChanged fires.
            sysTray = New System.Windows.Forms.NotifyIcon()
            If gobjSettings.CommunalMode Then
                sysTray.Icon = mOffIcon
                sysTray.Text = "GaltaTec - No user logged in."
            Else
                sysTray.Icon = mMainIcon
                ' The same 63-character limit applies here, so the text is cut to fit.
                SetTrayText("GaltaTec - " & gobjCurrentUser.RHAName & " is logged in.")
            End If

            sysTray.Visible = True


            ' The second icon gives a one-click scan: its Click runs the same ScanSelect as the
            ' Scan menu item.
            sysScanTray = New System.Windows.Forms.NotifyIcon()
            sysScanTray.Icon = mScanIcon
            sysScanTray.Text = "Click to Scan with GaltaTec"
            AddHandler sysScanTray.Click, AddressOf ScanSelect
            ' The device count is taken only here, so a scanner attached later does not bring this
            ' icon back until the next start.
            sysScanTray.Visible = (GetTWAINCount() > 0)

            ' This code initializes the sys tray icon in accordance with the
            ' User Interface document.

            ' Create the menu items and event handlers for the System Tray menus
            '-----------------------------------------
            mMenuItems(MENUITEM_ABOUT) = New MenuItem("About GaltaTec...", AddressOf AboutSelect)
            mMenuItems(MENUITEM_HELP) = New MenuItem("Help...", AddressOf ShowHelp)
            mMenuItems(MENUITEM_TELLUS) = New MenuItem("Tell Us!...", AddressOf ShowTellUs)
            mMenuItems(MENUITEM_ABOUTSEPBAR) = New MenuItem("-")
            mMenuItems(MENUITEM_LOGIN) = New MenuItem("Login...", AddressOf LoginSelect)
            ' The Login item is useful only in communal mode, where users take turns on one
            ' machine; ResolveMenuState sets this again on every popup.
            If gobjSettings.CommunalMode = False Then mMenuItems(MENUITEM_LOGIN).Visible = False
            mMenuItems(MENUITEM_UPDATE) = New MenuItem("Update User Profile", AddressOf UpdateSelect)
            mMenuItems(MENUITEM_LOGINSEPBAR) = New MenuItem("-")

            ' All resolution items and their separator start hidden, and nothing in this form
            ' makes them visible; ResolveMenuState still keeps their enabled and checked states
            ' current.
            mMenuItems(MENUITEM_LOWRES) = New MenuItem("Low Resolution", AddressOf LowResSelect)
            mMenuItems(MENUITEM_LOWRES).Visible = False
            mMenuItems(MENUITEM_MEDRES) = New MenuItem("Medium Resolution", AddressOf MedResSelect)
            mMenuItems(MENUITEM_MEDRES).Visible = False
            mMenuItems(MENUITEM_HIRES) = New MenuItem("High Resolution", AddressOf HighResSelect)
            mMenuItems(MENUITEM_HIRES).Visible = False
            mMenuItems(MENUITEM_FINERES) = New MenuItem("Fine Resolution", AddressOf FineResSelect)
            mMenuItems(MENUITEM_FINERES).Visible = False
            mMenuItems(MENUITEM_CUSTOMRES) = New MenuItem("Custom Resolution", AddressOf CustomResSelect)
            mMenuItems(MENUITEM_CUSTOMRES).Visible = False
            mMenuItems(MENUITEM_RESSEPBAR) = New MenuItem("-")
            mMenuItems(MENUITEM_RESSEPBAR).Visible = False

            ' A parent item with no handler of its own, so clicking it only opens the three mode
            ' choices added below. It also starts hidden.
            mMenuItems(MENUITEM_CAPTUREMODE) = New MenuItem("Capture Mode")
            mMenuItems(MENUITEM_CAPTUREMODE).Visible = False

            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_DEFAULT) = New MenuItem("Default", AddressOf CaptureModeDefaultSelect)
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_TEXT) = New MenuItem("Text based systems (Output is B/W)", AddressOf CaptureModeBWTextSelect)
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_WEB) = New MenuItem("Websites not using black text (Output is B/W)", AddressOf CaptureModeBWWebSelect)

            mMenuItems(MENUITEM_CAPTUREMODE).MenuItems.Add(mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_DEFAULT))
            mMenuItems(MENUITEM_CAPTUREMODE).MenuItems.Add(mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_TEXT))
            mMenuItems(MENUITEM_CAPTUREMODE).MenuItems.Add(mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_WEB))

            mMenuItems(MENUITEM_CAPTURESEPBAR) = New MenuItem("-")
            mMenuItems(MENUITEM_CAPTURESEPBAR).Visible = False

            mMenuItems(MENUITEM_SETTINGS) = New MenuItem("Admin Settings...", AddressOf SettingsSelect)
            mMenuItems(MENUITEM_USERSETTINGS) = New MenuItem("User Settings...", AddressOf UserSettingsSelect)
            mMenuItems(MENUITEM_SETTINGSSEPBAR) = New MenuItem("-")
            mMenuItems(MENUITEM_SCAN) = New MenuItem("Scan...", AddressOf ScanSelect)
            ' DefaultItem shows the Scan entry in bold as the menu's default action.
            mMenuItems(MENUITEM_SCAN).DefaultItem = True
            mMenuItems(MENUITEM_CAMERA) = New MenuItem("Photo Capture...", AddressOf CameraSelect)
            mMenuItems(MENUITEM_SCANSEPBAR) = New MenuItem("-")
            mMenuItems(MENUITEM_EXIT) = New MenuItem("Exit GaltaTec", AddressOf ExitSelect)

            ' The array order becomes the on-screen order; every slot from 0 to MENU_MAXINDEX must
            ' be filled by now.
            mobjSysTrayMenu = New ContextMenu(mMenuItems)

            ' Now associate this context menu with the TrayIcon
            sysTray.ContextMenu = mobjSysTrayMenu

        Catch e As Exception
            ' Just swallow this error
        End Try

        ' Runs even if the Try above failed, so the menu's first state reflects the current
        ' devices and login.
        Call ResolveMenuState()

    End Sub

    ''' <summary>
    ''' What the form needs once it is built (the tray is made in New): the user's login events, and
    ''' the polling timers with their intervals from the settings. The communal timer ticks once a
    ''' minute, so CommunalTimeout counts minutes.
    ''' </summary>
    Public Sub Initialize()

        ' Going through the property wires LoginChanged, so login changes after this point refresh
        ' the menu and the tray icon.
        CurrentUser = gobjCurrentUser

        ' Timer intervals are in milliseconds, so PackagePollFreq and UserTNPollFreq are taken as
        ' milliseconds.
        tmrPackagePoll.Interval = gobjSettings.PackagePollFreq
        tmrPackagePoll.Enabled = True

        tmrUserTNPoll.Interval = gobjSettings.UserTNPollFreq
        tmrUserTNPoll.Enabled = True

        ' The idle counter runs only in communal mode; outside it, ActivityLapse is reset but
        ' never counts up.
        tmrCommunal.Interval = 60000
        tmrCommunal.Enabled = gobjSettings.CommunalMode

        InitializePrintCapture()

    End Sub

    ''' <summary>
    ''' Creates the capture printer's driver object, joins its document events to the pdfPrinter_
    ''' handlers and starts capture on the GaltaTec printer. Events come on this form's thread.
    ''' </summary>
    Private Sub InitializePrintCapture()

        Try
            ' CreateObject looks up the COM class by its ProgID at run time; if the class is not
            ' registered it throws, and the handler below logs the error.
            mobjPDFPrinter = CType(CreateObject("BIPRNDRVLib.BiPrnDrv"), BIPRNDRVLib.BiPrnDrv)

            AddHandler mobjPDFPrinter.StarDoc, AddressOf pdfPrinter_StarDoc
            AddHandler mobjPDFPrinter.StartPage, AddressOf pdfPrinter_StartPage
            AddHandler mobjPDFPrinter.EndDoc, AddressOf pdfPrinter_EndDoc

            ' Events can arrive only after StartCapture, so the handlers must be attached first,
            ' as they are above.
            mobjPDFPrinter.StartCapture("GaltaTec", 0)

        Catch e As Exception
            gobjLog.WriteEntry(e, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Each click opens a new, modeless photo window, so several can be open at once.
    ''' </summary>
    Private Sub CameraSelect(ByVal sender As System.Object, _
      ByVal e As System.EventArgs)

        Dim TakePhoto As frmPhoto
        TakePhoto = New frmPhoto()
        TakePhoto.Show()
    End Sub

    ''' <summary>
    ''' Takes one image from the TWAIN source currently selected on gobjTwain, with the driver's own
    ''' dialog turned off, and closes the source before returning.
    ''' </summary>
    Public Function TakePicture() As Image

        ' One page only, unlike ScanSelect, which uses -1 to collect a whole feed.
        gobjTwain.MaxPages = 1
        gobjTwain.DisplayHandle = Me.Handle
        gobjTwain.AppName = "GaltaTec"
        gobjTwain.UserInterface = DTI.ImageMan.Twain.UserInterfaces.DisableUserInterface
        gobjTwain.ShowIndicators = True

        ' This line has no error handler, so a driver exception propagates to the caller and
        ' CloseSource below is skipped.
        Dim img As Image = gobjTwain.ScanPage()

        gobjTwain.CloseSource()

        Return img
    End Function

    ''' <summary>
    ''' Scans every page the selected device delivers, saves them through SaveScanImage and opens
    ''' the saved file with PXPrintBoot.exe. A missing device, a scan error, a save failure or an
    ''' empty result each ends with a message or a log entry.
    ''' </summary>
    Private Sub ScanSelect( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs)

        ActivityLapse = 0

        ' This guard stops a second scan from the menu or the scan icon while one is in progress;
        ' every path that exits must clear the flag, as the early return below does.
        If gflgScanning = True Then Exit Sub

        gflgScanning = True

        Dim lobjImages As ArrayList
        Dim lstrFilePath As String = ""
        Dim lobjImage As Image
        Dim lflgBitDepthOK As Boolean = False
        Dim lobjLoggerValues As New LoggerFieldValues

        ' We need to first resolve which TWAIN Capture we are going to use.
        Dim lflgResolved As Boolean = False
        Try
            ' ResolveTWAINDevice may show a device picker and may persist the choice as
            ' DefaultScannerID.
            lflgResolved = ResolveTWAINDevice(cConstants.TwainDeviceTypes.DeviceTypeScanner)
        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try
        ' False covers no sources, a cancelled picker, and a picked name that no longer matches
        ' any source.
        If lflgResolved = False Then
            ' The user chose to cancel the selection of a scanner.
            MessageBox.Show("Either a scanner was not selected, or GaltaTec could not detect any connected scanners; scan failed.", "GaltaTec")
            gflgScanning = False
            Exit Sub
        End If


        lobjImages = New ArrayList()

        Try
            ' -1 lets the driver deliver as many pages as the feeder holds; the While loop below
            ' keeps reading until ScanPage returns Nothing.
            gobjTwain.MaxPages = -1
            gobjTwain.DisplayHandle = Me.Handle
            gobjTwain.AppName = "GaltaTec"
            gobjTwain.UserInterface = DTI.ImageMan.Twain.UserInterfaces.DisableUserInterface
            gobjTwain.ShowIndicators = True
            gobjTwain.PaperSize = DTI.ImageMan.Twain.PaperSizes.USLetter

            ' 09/10/11 - Also need to check for duplex mode setting
            Dim lflgDuplexMode As Boolean = IsDuplexScanningEnabled()
            ' The prompt setting opens a modal dialog at this point, before any pages are read.
            gobjTwain.NegotiateCapability(DTI.ImageMan.Twain.Capabilities.DuplexEnabled, lflgDuplexMode)

            ' Only Color and BlackWhite set a pixel type and resolution; any other value leaves
            ' the driver's defaults.
            Select Case gobjSettings.ScanColorDepth
                Case cSettings.skScanColorDepth.Color
                    gobjTwain.PixelType = DTI.ImageMan.Twain.PixelTypes.RGB

                    ' NegotiateCapability returns False when the device refuses a value, and that
                    ' result picks which resolution setting is used next.
                    lflgBitDepthOK = gobjTwain.NegotiateCapability(DTI.ImageMan.Twain.Capabilities.BitDepth, gobjSettings.ScanBitDepth)

                    ' When the device refuses the bit depth, FailoverScanResolution is used
                    ' instead of ScanResolution.
                    If lflgBitDepthOK = False Then

                        lobjLoggerValues.Add("BitDepth", gobjSettings.ScanBitDepth.ToString())
                        gobjLog.WriteEntry(Logger.fcLogEntryTypes.Warning, "Failed to set bit depth for scanner: " & gobjSettings.DefaultScannerID, 0, Nothing)
                        ' Set the resolution
                        If (gobjTwain.NegotiateCapability(DTI.ImageMan.Twain.Capabilities.XResolution, gobjSettings.FailoverScanResolution) = False) Then

                            ' The X axis is tried first. If it is refused, the Resolution property
                            ' is set directly and Y is not negotiated; if it is accepted, a Y
                            ' refusal is only logged.
                            lobjLoggerValues = New LoggerFieldValues()
                            lobjLoggerValues.Add("BitDepth", "75")
                            lobjLoggerValues.Add("TwainError", gobjTwain.LastError.Details)
                            gobjLog.WriteEntry(Logger.fcLogEntryTypes.Warning, "Set XRes failed.", 0, lobjLoggerValues)

                            gobjTwain.Resolution = gobjSettings.FailoverScanResolution

                        Else
                            If (gobjTwain.NegotiateCapability(DTI.ImageMan.Twain.Capabilities.YResolution, gobjSettings.FailoverScanResolution) = False) Then
                                lobjLoggerValues = New LoggerFieldValues()
                                lobjLoggerValues.Add("BitDepth", "75")
                                lobjLoggerValues.Add("TwainError", gobjTwain.LastError.Details)
                                gobjLog.WriteEntry(Logger.fcLogEntryTypes.Warning, "Set YRes failed.", 0, lobjLoggerValues)
                            End If
                        End If
                    Else
                        ' Set the resolution
                        If (gobjTwain.NegotiateCapability(DTI.ImageMan.Twain.Capabilities.XResolution, gobjSettings.ScanResolution) = False) Then
                            ' The same X-then-Y order as the failover branch above, using the
                            ' normal ScanResolution.
                            lobjLoggerValues.Add("BitDepth", gobjSettings.ScanBitDepth.ToString())
                            lobjLoggerValues.Add("TwainError", gobjTwain.LastError.Details)
                            gobjLog.WriteEntry(Logger.fcLogEntryTypes.Warning, "Set XRes failed.", 0, lobjLoggerValues)

                            gobjTwain.Resolution = gobjSettings.ScanResolution

                        Else
                            If (gobjTwain.NegotiateCapability(DTI.ImageMan.Twain.Capabilities.YResolution, gobjSettings.ScanResolution) = False) Then
                                lobjLoggerValues.Add("BitDepth", gobjSettings.ScanBitDepth.ToString())
                                lobjLoggerValues.Add("TwainError", gobjTwain.LastError.Details)
                                gobjLog.WriteEntry(Logger.fcLogEntryTypes.Warning, "Set YRes failed.", 0, lobjLoggerValues)
                            End If
                        End If
                    End If

                ' Bitonal scans use their own BWScanResolution and do not try any bit depth.
                Case cSettings.skScanColorDepth.BlackWhite
                    ' Now set the b&w pixel depth
                    gobjTwain.PixelType = DTI.ImageMan.Twain.PixelTypes.BitonalOneBitPerPixel

                    ' Set the resolution
                    If (gobjTwain.NegotiateCapability(DTI.ImageMan.Twain.Capabilities.XResolution, gobjSettings.BWScanResolution) = False) Then
                        lobjLoggerValues.Add("BitDepth", gobjSettings.ScanBitDepth.ToString())
                        lobjLoggerValues.Add("TwainError", gobjTwain.LastError.Details)
                        gobjLog.WriteEntry(Logger.fcLogEntryTypes.Warning, "Set XRes failed.", 0, lobjLoggerValues)

                        ' Falls back to the Resolution property when per-axis negotiation is
                        ' refused.
                        gobjTwain.Resolution = gobjSettings.BWScanResolution

                    Else
                        If (gobjTwain.NegotiateCapability(DTI.ImageMan.Twain.Capabilities.YResolution, gobjSettings.BWScanResolution) = False) Then
                            lobjLoggerValues.Add("BitDepth", gobjSettings.ScanBitDepth.ToString())
                            lobjLoggerValues.Add("TwainError", gobjTwain.LastError.Details)
                            gobjLog.WriteEntry(Logger.fcLogEntryTypes.Warning, "Set YRes failed.", 0, lobjLoggerValues)

                        End If
                    End If

            End Select

            lobjImage = gobjTwain.ScanPage()

            ' This while loop handles the multiple images (pages) that are 
            '  returned.
            While Not lobjImage Is Nothing
                ' Pages pile up in memory until the feed ends; an exception midway leaves the
                ' pages read so far in the list, and they are still saved below.
                lobjImages.Add(lobjImage)
                lobjImage = gobjTwain.ScanPage()
            End While
        Catch ex As Exception
            MessageBox.Show("An unexpected error was encountered while scanning. If this problem persists, contact customer support.", "GaltaTec")
            gobjLog.WriteEntry(ex, Nothing)
        End Try

        Try
            ' Closed in its own Try so that a close error cannot skip saving the pages or clearing
            ' the busy flag.
            gobjTwain.CloseSource()
        Catch ex As Exception

        End Try


        ' With no pages the user sees no message, only a log warning.
        If lobjImages.Count > 0 Then

            'We use a module level function to process the capture
            ' so it can be accessed from one location
            lstrFilePath = GenerateScanFilePath()
            ' SaveScanImage reports success as a Boolean, so a False result takes the warning
            ' branch and does not throw.
            If SaveScanImage(lstrFilePath, lobjImages) Then
                ' Now, start PXPRINTBOOT.EXE from the application directory

                Dim lstrBasePath As String
                Dim lstrPDFImage As String

                lstrBasePath = Application.StartupPath
                ' The helper program is looked for next to this application's own executable.
                lstrPDFImage = System.IO.Path.Combine(lstrBasePath, "PXPrintBoot.exe")

                Try
                    ' Chr(34) is a double quote; wrapping the path keeps one with spaces as a
                    ' single command-line argument.
                    Process.Start(lstrPDFImage, Chr(34) & lstrFilePath & Chr(34))
                Catch ex As Exception
                    lobjLoggerValues = New LoggerFieldValues()
                    lobjLoggerValues.Add("PrintBoot Path", lstrPDFImage)
                    gobjLog.WriteEntry(ex, lobjLoggerValues)
                End Try

            Else
                gobjLog.WriteEntry(Logger.fcLogEntryTypes.Warning, "Failed to write scanned image to disk.", 0, Nothing)
                MessageBox.Show("An unexpected error was encountered attempting to save scanned image. If this problem persists, contact customer support.", "GaltaTec")
            End If

        Else
            gobjLog.WriteEntry(Logger.fcLogEntryTypes.Warning, "Failed to acquire image from scanner.", 0, Nothing)
            ' Don't close the application if we fail to acquire data from the scanner source
        End If

        ' Cleared on every path that reaches the end of the method, so the next click can scan.
        gflgScanning = False

        Exit Sub

    End Sub

    ''' <summary>
    ''' Turns ScanDuplexMode into the on/off value passed to the driver; any value other than the
    ''' three listed gives False.
    ''' </summary>
    Private Function IsDuplexScanningEnabled() As Boolean
        Dim lflgDuplexMode As Boolean = False
        Select Case (gobjSettings.ScanDuplexMode)
            Case cSettings.skScanDuplexMode.DuplexDisabled
                lflgDuplexMode = False
            Case cSettings.skScanDuplexMode.DuplexEnabled
                lflgDuplexMode = True
            ' The prompt is modal and owned by this form; the choice is read before Dispose, and
            ' anything but DuplexEnabled counts as simplex.
            Case cSettings.skScanDuplexMode.DuplexPrompt
                Dim lfrmScanDuplexPref As New frmScanDuplexPref()
                lfrmScanDuplexPref.ShowDialog(Me)
                lflgDuplexMode = (lfrmScanDuplexPref.DuplexMode = cSettings.skScanDuplexMode.DuplexEnabled)
                lfrmScanDuplexPref.Dispose()
        End Select

        Return lflgDuplexMode
    End Function

    ''' <summary>
    ''' Sets gobjTwain.CurrentSource for a scanner or camera and returns True once it is set. The
    ''' order is: the only connected source, then the saved default if it is connected, then a
    ''' picker dialog.
    ''' </summary>
    Public Function ResolveTWAINDevice(ByVal pDeviceType As Integer) As Boolean

        Dim lobjDialogPick As frmScanners
        Dim lobjSource As DTI.ImageMan.Twain.Identity
        Dim lflgSourceMatch As Boolean

        lflgSourceMatch = False


        ' Do we have a default set?

        If gobjTwain.Sources.Count = 0 Then
            ' With no TWAIN sources there is nothing to select, and no dialog is shown.
            Return False
        Else

            ' If only one source, select it as the source. If not, bring up dialog or 
            '  or just throw an error.

            If gobjTwain.Sources.Count = 1 Then
                ' One source is chosen without asking, and its name becomes the saved default;
                ' settings are saved only when the name differs, so repeat scans do not rewrite
                ' them.
                For Each lobjSource In gobjTwain.Sources
                    Select Case (pDeviceType)
                        Case cConstants.TwainDeviceTypes.DeviceTypeScanner
                            If (gobjSettings.DefaultScannerID <> lobjSource.ProductName) Then
                                gobjSettings.DefaultScannerID = lobjSource.ProductName
                                gobjSettings.Save()
                            End If
                            gobjTwain.CurrentSource = lobjSource
                        Case cConstants.TwainDeviceTypes.DeviceTypeCamera
                            If (gobjSettings.DefaultCameraID <> lobjSource.ProductName) Then
                                gobjSettings.DefaultCameraID = lobjSource.ProductName
                                gobjSettings.Save()
                            End If
                            gobjTwain.CurrentSource = lobjSource
                        Case Else
                    End Select
                Next 'lobjSource
                Return True
            Else

                ' A saved default is tried only when it is non-empty. For example, with sources A
                ' and B and a default of B, B is chosen with no dialog; with a default of C that
                ' is not connected, the loop finds nothing and the picker opens.
                If (pDeviceType = cConstants.TwainDeviceTypes.DeviceTypeScanner AndAlso gobjSettings.DefaultScannerID.Length > 0) OrElse (pDeviceType = cConstants.TwainDeviceTypes.DeviceTypeCamera AndAlso gobjSettings.DefaultCameraID.Length > 0) Then
                    ' Iterate through all connected devices, making sure that a selected default device is connected
                    For Each lobjSource In gobjTwain.Sources
                        Select Case (pDeviceType)
                            Case cConstants.TwainDeviceTypes.DeviceTypeScanner
                                If (lobjSource.ProductName = gobjSettings.DefaultScannerID) Then
                                    gobjTwain.CurrentSource = lobjSource
                                    Return True
                                End If
                            Case cConstants.TwainDeviceTypes.DeviceTypeCamera
                                If (lobjSource.ProductName = gobjSettings.DefaultCameraID) Then
                                    gobjTwain.CurrentSource = lobjSource
                                    Return True
                                End If
                        End Select
                    Next

                Else
                    lflgSourceMatch = False
                End If

                ' If no source match occurred, we have to select a source for the user.
                '  Bring up selection dialog.
                If lflgSourceMatch = False Then

                    ' Reached when there is no saved default or the default is not connected.
                    lobjDialogPick = New frmScanners
                    lobjDialogPick.Initialize(pDeviceType)

                    lobjDialogPick.ShowDialog(Me)

                    If lobjDialogPick.Cancelled = False Then
                        Select Case pDeviceType
                            Case cConstants.TwainDeviceTypes.DeviceTypeScanner
                                ' The picked name is saved before it is looked up, so even a name
                                ' that then fails to match becomes the new default.
                                gobjSettings.DefaultScannerID = lobjDialogPick.SelectedDevice
                                gobjSettings.Save()
                                ' We no longer close the source here, so that it is remembered in windows XP land after 
                                '  being set.
                                For Each lobjSource In gobjTwain.Sources
                                    If (lobjSource.ProductName = gobjSettings.DefaultScannerID) Then
                                        gobjTwain.CurrentSource = lobjSource
                                        Return True
                                    End If
                                Next
                                ' False here means the name from the dialog matched no connected
                                ' source's ProductName.
                                Return False

                            Case cConstants.TwainDeviceTypes.DeviceTypeCamera
                                gobjSettings.DefaultCameraID = lobjDialogPick.SelectedDevice
                                gobjSettings.Save()
                                For Each lobjSource In gobjTwain.Sources
                                    If (lobjSource.ProductName = gobjSettings.DefaultCameraID) Then
                                        gobjTwain.CurrentSource = lobjSource
                                        Return True
                                    End If
                                Next
                                Return False

                            Case Else
                                ' Unrecognized device type. This is an error.
                        End Select

                    Else
                        ' A cancelled picker leaves the saved default and the current source
                        ' unchanged.
                        Return False
                    End If
                End If

            End If

        End If
    End Function

    ''' <summary>
    ''' Picks a DirectShow video input device and stores a new VideoCaptureDevice in
    ''' gobjVideoSource, matching by FilterInfo.Name. The order matches ResolveTWAINDevice: the only
    ''' device, then the saved DefaultCameraID, then the picker dialog.
    ''' </summary>
    Public Function ResolveCameraDevice() As Boolean
        Dim lobjDialogPick As frmScanners
        Dim lobjCollection As FilterInfoCollection

        Dim lobjDeviceInfo As FilterInfo
        Dim lflgSourceMatch As Boolean
        lflgSourceMatch = False

        Try

            ' Each call enumerates the devices again, so cameras attached since the last call are
            ' seen.
            lobjCollection = New FilterInfoCollection(FilterCategory.VideoInputDevice)
            If lobjCollection.Count = 0 Then
                Return False

            Else

                ' A lone device is used without asking and saved as the default.
                If lobjCollection.Count = 1 Then
                    For Each lobjDeviceInfo In lobjCollection
                        If (gobjSettings.DefaultCameraID <> lobjDeviceInfo.Name) Then
                            gobjSettings.DefaultCameraID = lobjDeviceInfo.Name
                            gobjSettings.Save()
                        End If
                        gobjVideoSource = New VideoCaptureDevice(lobjDeviceInfo.MonikerString)
                    Next
                    Return True
                Else

                    ' Matching takes the first device whose Name equals the saved ID, so of two
                    ' cameras with the same name, the first listed wins.
                    If gobjSettings.DefaultCameraID.Length > 0 Then
                        ' Iterate through all connected devices, making sure that a selected default device is connected
                        For Each lobjDeviceInfo In lobjCollection
                            If (gobjSettings.DefaultCameraID = lobjDeviceInfo.Name) Then
                                ' Code em up
                                gobjVideoSource = New VideoCaptureDevice(lobjDeviceInfo.MonikerString)
                                Return True
                            End If
                        Next

                    Else
                        lflgSourceMatch = False
                    End If

                    ' If no source match occurred, we have to select a source for the user.
                    '  Bring up selection dialog.
                    If lflgSourceMatch = False Then
                        ' The picker writes DefaultCameraID, which is saved before the lookup
                        ' below, just as in the TWAIN version.
                        lobjDialogPick = New frmScanners
                        lobjDialogPick.Initialize(TWAIN_CAMERA)
                        lobjDialogPick.ShowDialog(Me)

                        If lobjDialogPick.Cancelled = False Then
                            gobjSettings.DefaultCameraID = lobjDialogPick.SelectedDevice
                            gobjSettings.Save()
                            ' We no longer close the source here, so that it is remembered in windows XP land after 
                            '  being set.
                            For Each lobjDeviceInfo In lobjCollection
                                If (gobjSettings.DefaultCameraID = lobjDeviceInfo.Name) Then
                                    ' Code em up
                                    gobjVideoSource = New VideoCaptureDevice(lobjDeviceInfo.MonikerString)
                                    Return True
                                End If
                            Next
                            ' The picked name matched no device in the collection taken at the
                            ' start of this method.
                            Return False
                        Else
                            Return False
                        End If
                    End If

                End If
            End If

        Catch e As Exception
            ' Any enumeration or device-creation error counts as no camera selected.
            gobjLog.WriteEntry(e, Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Counts TWAIN sources, leaving out those whose ProductName begins with "WIA". For example,
    ''' sources named "WIA-X" and "ScannerY" give 1. StartsWith is case-sensitive, so a name
    ''' beginning "wia" is still counted.
    ''' </summary>
    Public Function GetTWAINCount() As Integer
        Dim lobjSource As DTI.ImageMan.Twain.Identity
        Dim lintCount As Integer = 0

        Try
            If gobjTwain.Sources.Count = 0 Then
                Return 0
            Else
                ' Enumerating sources can open the TWAIN session, so CloseSource below runs on
                ' every path, in its own Try.
                For Each lobjSource In gobjTwain.Sources
                    ' Make sure this ISN'T a WIA device - otherwise, this will come back as a Twain device.
                    If lobjSource.ProductName.StartsWith("WIA") = False Then
                        lintCount += 1
                    End If
                Next 'lobjSource
            End If
        Catch e As Exception
            gobjLog.WriteEntry(e, Nothing)
            lintCount = 0
        End Try

        Try
            ' Runs after errors too, so that later scans find the session closed.
            gobjTwain.CloseSource()
        Catch e As Exception
        End Try

        Return lintCount

    End Function

    ''' <summary>
    ''' Returns the number of DirectShow video input devices, or 0 if they cannot be enumerated.
    ''' </summary>
    Public Function GetNonTWAINCount() As Integer
        Dim lobjCollection As FilterInfoCollection

        Dim lintCount As Integer = 0

        Try
            ' Counts every video input device, with no WIA-style filtering.
            lobjCollection = New FilterInfoCollection(FilterCategory.VideoInputDevice)
            lintCount = lobjCollection.Count

        Catch e As Exception
            gobjLog.WriteEntry(e, Nothing)
            lintCount = 0
        End Try


        Return lintCount

    End Function

    ''' <summary>
    ''' Starts PollUserDataOverride on a thread-pool thread so that the tray stays responsive while
    ''' the profile updates.
    ''' </summary>
    Private Sub UpdateSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        Dim lobjPollUserData As PollUserDataDelegate


        ' The flag is set here but not cleared in this form; until something else clears it, later
        ' clicks return at once.
        If gflgUpdatingProfile = True Then Exit Sub

        gflgUpdatingProfile = True

        ' Fire-and-forget: EndInvoke is never called, so this form does not see the outcome or any
        ' exception.
        lobjPollUserData = New PollUserDataDelegate(AddressOf PollUserDataOverride)
        lobjPollUserData.BeginInvoke(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Always ends with a fresh login prompt; if someone is logged in they are logged out first, so
    ''' the same item acts as a user switch.
    ''' </summary>
    Private Sub LoginSelect( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs)

        ActivityLapse = 0
        ' Logout and Login are expected to raise LoginChanged, which refreshes the menu and the
        ' tray icon.
        If gobjCurrentUser.LoggedIn Then
            gobjCurrentUser.Logout()
        End If

        '  The activate server login shell.

        gobjCurrentUser.Login(Nothing)

    End Sub

    ''' <summary>
    ''' Stores 100 x 100 on the current user after a Yes/No warning; the other presets do not ask.
    ''' </summary>
    Private Sub LowResSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        Dim lstrWarning As String
        Dim dResult As DialogResult

        lstrWarning = "Selecting ""Low Resolution"" will speed up GaltaTec, but degrades the quality of the captured image." & _
            "  Would you like to continue?"

        ActivityLapse = 0

        ' No leaves both the check marks and the stored resolution as they were.
        dResult = MessageBox.Show(lstrWarning, "GaltaTec", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If dResult = System.Windows.Forms.DialogResult.No Then Exit Sub

        Try
            ' Only three of the five items are touched, but ResolveMenuState sets all five checks
            ' again from XRes on the next popup.
            mMenuItems(MENUITEM_LOWRES).Checked = True
            mMenuItems(MENUITEM_MEDRES).Checked = False
            mMenuItems(MENUITEM_HIRES).Checked = False

            SetResolution(100, 100)

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Stores 200 x 200 with no confirmation.
    ''' </summary>
    Private Sub MedResSelect( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs)

        ActivityLapse = 0

        Try
            mMenuItems(MENUITEM_LOWRES).Checked = False
            mMenuItems(MENUITEM_MEDRES).Checked = True
            mMenuItems(MENUITEM_HIRES).Checked = False

            SetResolution(200, 200)

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Stores 300 x 300 with no confirmation.
    ''' </summary>
    Private Sub HighResSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        ActivityLapse = 0

        Try
            mMenuItems(MENUITEM_LOWRES).Checked = False
            mMenuItems(MENUITEM_MEDRES).Checked = False
            mMenuItems(MENUITEM_HIRES).Checked = True

            SetResolution(300, 300)

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Stores 600 x 600; ResolveMenuState checks Fine only for an XRes of exactly 600.
    ''' </summary>
    Private Sub FineResSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        ActivityLapse = 0

        Try
            mMenuItems(MENUITEM_LOWRES).Checked = False
            mMenuItems(MENUITEM_MEDRES).Checked = False
            mMenuItems(MENUITEM_HIRES).Checked = False
            mMenuItems(MENUITEM_FINERES).Checked = True

            SetResolution(600, 600)

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Uses CustomPrintResolution for both axes. If that value equals a preset, such as 200, the
    ''' next popup checks Medium instead of Custom, because the checks come from XRes.
    ''' </summary>
    Private Sub CustomResSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)
        ' CShort throws OverflowException for values outside -32768 to 32767, and the conversion
        ' runs before the Try below.
        Dim lsngCustomResolution As Short

        ' We need to pull the custom resolution
        lsngCustomResolution = CShort(gobjSettings.CustomPrintResolution)

        ActivityLapse = 0

        ' Checks are cleared on all four other items before Custom is marked.
        Try
            mMenuItems(MENUITEM_LOWRES).Checked = False
            mMenuItems(MENUITEM_MEDRES).Checked = False
            mMenuItems(MENUITEM_HIRES).Checked = False
            mMenuItems(MENUITEM_FINERES).Checked = False
            mMenuItems(MENUITEM_CUSTOMRES).Checked = True

            SetResolution(lsngCustomResolution, lsngCustomResolution)

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Resolution is stored on the user, not in the global settings, so it follows whoever is
    ''' logged in.
    ''' </summary>
    Private Sub SetResolution(ByVal pXRes As Short, ByVal pYRes As Short)

        Try
            gobjCurrentUser.XRes = pXRes
            gobjCurrentUser.YRes = pYRes

            ' Save is inside the Try; a failure is logged, and the new values stay on the
            ' in-memory user object.
            gobjCurrentUser.Save()
        Catch e As Exception
            gobjLog.WriteEntry(e, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Capture mode, unlike resolution, is stored in global settings, so it applies to every user
    ''' of this machine.
    ''' </summary>
    Private Sub CaptureModeDefaultSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        ActivityLapse = 0

        Try
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_DEFAULT).Checked = True
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_TEXT).Checked = False
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_WEB).Checked = False

            ' The three handlers act as radio buttons: each checks itself, unchecks the other two
            ' and saves one enum value.
            gobjSettings.CaptureMode = cSettings.skCaptureMode.CaptureModeDefault
            gobjSettings.Save()

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Selects the black-and-white mode for text-based systems.
    ''' </summary>
    Private Sub CaptureModeBWTextSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        ActivityLapse = 0

        Try
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_DEFAULT).Checked = False
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_TEXT).Checked = True
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_WEB).Checked = False

            gobjSettings.CaptureMode = cSettings.skCaptureMode.CaptureModeTextBW
            gobjSettings.Save()

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Selects the black-and-white mode for websites whose text is not black.
    ''' </summary>
    Private Sub CaptureModeBWWebSelect( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs)
        ActivityLapse = 0

        Try
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_DEFAULT).Checked = False
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_TEXT).Checked = False
            mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_WEB).Checked = True

            gobjSettings.CaptureMode = cSettings.skCaptureMode.CaptureModeWebBW
            gobjSettings.Save()

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Each click builds a new modeless About window and puts it in the shared aboutForm variable.
    ''' </summary>
    Private Sub AboutSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        ActivityLapse = 0

        '  Bring up the about dialog.
        aboutForm = New frmAbout
        aboutForm.Show()
        aboutForm.Activate()

    End Sub

    ''' <summary>
    ''' The admin settings dialog is modal, so the tray menu is blocked until it closes.
    ''' </summary>
    Private Sub SettingsSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        ActivityLapse = 0

        '  Bring up the admin settings dialog.
        settingsForm = New frmSettings()
        ' Initialize must come before ShowDialog so that the dialog opens with current values.
        settingsForm.Initialize()

        settingsForm.ShowDialog()

    End Sub

    ''' <summary>
    ''' In communal mode, a logged-out user is refused; otherwise the modal user settings dialog
    ''' opens.
    ''' </summary>
    Private Sub UserSettingsSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        ' Put error popup here
        Dim lstrErrorPopup As String = ""

        ActivityLapse = 0

        ' With no user object, the click does nothing and shows no message.
        If (gobjCurrentUser Is Nothing) Then
            ' Get out of the function.
        Else
            ' Check if you have a valid user logged in if in communal mode
            If ((gobjSettings.CommunalMode) And (gobjCurrentUser.LoggedIn = False)) Then
                ' Throw a pop up here
                lstrErrorPopup = "You must be logged in to change your User Settings."
                ' The And operator evaluates both sides, which is harmless here because
                ' gobjCurrentUser is known not to be Nothing.
                MessageBox.Show(lstrErrorPopup, "GaltaTec", MessageBoxButtons.OK)
            Else
                '  Bring up the user settings dialog.
                usersettingsForm = New frmUserSettings
                ' Initialize runs before ShowDialog, as for the admin dialog.
                usersettingsForm.Initialize()
                usersettingsForm.ShowDialog()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Exits only after OK; on Cancel the application keeps running and capturing.
    ''' </summary>
    Private Sub ExitSelect( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs)

        Dim lstrWarning As String
        Dim dResult As DialogResult

        ActivityLapse = 0

        lstrWarning = "Stopping the GaltaTec application will cause print captures to stop until GaltaTec is restarted. Do you still wish to exit?"

        ' OK and Cancel here, unlike the Yes/No used for the low-resolution warning.
        dResult = MessageBox.Show(lstrWarning, "Confirm Exit", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        If dResult = System.Windows.Forms.DialogResult.OK Then

            'Update GaltaTec.xml for Updater
            sysTray.Visible = False
            ' Both icons are hidden before exit so that they leave the notification area at once.
            sysScanTray.Visible = False

            ' The updater data file is written before capture orphans are cleared and before the
            ' form closes.
            CreateUpdaterDataFile()

            ClearCaptureOrphans()

            ' Close runs the Closing handler, and then Application.Exit ends the message loop.
            Me.Close()
            Application.Exit()
        Else
            'do nothing
        End If

    End Sub

    ''' <summary>
    ''' Recomputes every item's visibility, enabled state and check mark from the devices, the OS,
    ''' the login and the settings. It runs at start-up, whenever the menu opens and whenever the
    ''' login changes.
    ''' </summary>
    Private Sub ResolveMenuState()
        ' Now resolve the menu state
        Dim lintScanners As Integer = GetTWAINCount()
        ' Both counts enumerate devices on every call, so opening the menu picks up devices
        ' attached since the last time.
        Dim lintCameras As Integer = GetNonTWAINCount()
        ' This call give us the OS version we are running on.
        Dim lintOSVersion As Integer = GetOSVersion()


        ' Everything below is in one Try, so an exception stops the remaining updates and the menu
        ' keeps the rest of its previous state.
        Try
            ' With one server holding two or more teams, the item is shown.
            If (gobjCurrentUser.LoggedIn = False) Then
                mMenuItems(MENUITEM_USERSETTINGS).Visible = False
            ElseIf (gobjCurrentUser.ServerList.Count < 2) Then
                ' Example: one server with three teams shows the item; one server with one team
                ' hides it.
                Dim lobjServer As cServer = gobjCurrentUser.ServerList.Item(0)
                If lobjServer IsNot Nothing Then
                    If (lobjServer.TeamList.Count < 2) Then
                        mMenuItems(MENUITEM_USERSETTINGS).Visible = False
                    Else
                        mMenuItems(MENUITEM_USERSETTINGS).Visible = True
                    End If
                Else
                    ' This is bad
                    mMenuItems(MENUITEM_USERSETTINGS).Visible = False
                End If
            Else
                mMenuItems(MENUITEM_USERSETTINGS).Visible = True
            End If

            ' Make sure the menu item for the camera add is turned off
            'Set the visibility of Mainmenu item Camera
            mMenuItems(MENUITEM_CAMERA).Visible = gobjCurrentUser.LoggedIn

            ' Set for login
            mMenuItems(MENUITEM_LOGIN).Visible = gobjSettings.CommunalMode

            ' Now we need to check for available devices for both camera and scanner
            mMenuItems(MENUITEM_SCAN).Enabled = (lintScanners > 0)

            ' On Vista and 7 the photo item depends on DirectShow cameras; on other systems it
            ' depends on the TWAIN count.
            If lintOSVersion = WIN_VISTA Or lintOSVersion = WIN_7 Then
                mMenuItems(MENUITEM_CAMERA).Enabled = (lintCameras > 0)
            Else
                ' This code branch uses the twain device
                mMenuItems(MENUITEM_CAMERA).Enabled = (lintScanners > 0)
            End If


            ' Outside communal mode the login text and the enabled state of the resolution items
            ' are never changed here.
            If gobjSettings.CommunalMode = True Then
                If gobjCurrentUser.LoggedIn Then
                    mMenuItems(MENUITEM_LOGIN).Text = "Logout " & gobjCurrentUser.RHAName
                    mMenuItems(MENUITEM_LOWRES).Enabled = True
                    mMenuItems(MENUITEM_MEDRES).Enabled = True
                    mMenuItems(MENUITEM_HIRES).Enabled = True
                    mMenuItems(MENUITEM_FINERES).Enabled = True
                    mMenuItems(MENUITEM_CUSTOMRES).Enabled = True
                Else
                    mMenuItems(MENUITEM_LOGIN).Text = "Login..."
                    mMenuItems(MENUITEM_LOWRES).Enabled = False
                    mMenuItems(MENUITEM_MEDRES).Enabled = False
                    mMenuItems(MENUITEM_HIRES).Enabled = False
                    mMenuItems(MENUITEM_FINERES).Enabled = False
                    mMenuItems(MENUITEM_CUSTOMRES).Enabled = False
                End If
            End If

            ' Checks come from the stored XRes only; YRes is not consulted.
            Select Case (gobjCurrentUser.XRes)

                Case 100
                    mMenuItems(MENUITEM_LOWRES).Checked = True
                    mMenuItems(MENUITEM_MEDRES).Checked = False
                    mMenuItems(MENUITEM_HIRES).Checked = False
                    mMenuItems(MENUITEM_FINERES).Checked = False
                    mMenuItems(MENUITEM_CUSTOMRES).Checked = False
                Case 200
                    mMenuItems(MENUITEM_LOWRES).Checked = False
                    mMenuItems(MENUITEM_MEDRES).Checked = True
                    mMenuItems(MENUITEM_HIRES).Checked = False
                    mMenuItems(MENUITEM_FINERES).Checked = False
                    mMenuItems(MENUITEM_CUSTOMRES).Checked = False
                Case 300
                    mMenuItems(MENUITEM_LOWRES).Checked = False
                    mMenuItems(MENUITEM_MEDRES).Checked = False
                    mMenuItems(MENUITEM_HIRES).Checked = True
                    mMenuItems(MENUITEM_FINERES).Checked = False
                    mMenuItems(MENUITEM_CUSTOMRES).Checked = False
                Case 600
                    mMenuItems(MENUITEM_LOWRES).Checked = False
                    mMenuItems(MENUITEM_MEDRES).Checked = False
                    mMenuItems(MENUITEM_HIRES).Checked = False
                    mMenuItems(MENUITEM_FINERES).Checked = True
                    mMenuItems(MENUITEM_CUSTOMRES).Checked = False
                ' Any XRes other than the four presets shows Custom as checked.
                Case Else
                    mMenuItems(MENUITEM_LOWRES).Checked = False
                    mMenuItems(MENUITEM_MEDRES).Checked = False
                    mMenuItems(MENUITEM_HIRES).Checked = False
                    mMenuItems(MENUITEM_FINERES).Checked = False
                    mMenuItems(MENUITEM_CUSTOMRES).Checked = True
            End Select

            ' A CaptureMode outside the three values leaves the current checks unchanged.
            Select Case gobjSettings.CaptureMode
                Case cSettings.skCaptureMode.CaptureModeDefault
                    mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_DEFAULT).Checked = True
                    mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_TEXT).Checked = False
                    mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_WEB).Checked = False
                Case cSettings.skCaptureMode.CaptureModeTextBW
                    mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_DEFAULT).Checked = False
                    mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_TEXT).Checked = True
                    mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_WEB).Checked = False
                Case cSettings.skCaptureMode.CaptureModeWebBW
                    mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_DEFAULT).Checked = False
                    mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_TEXT).Checked = False
                    mMenuItemsCaptureMode(MENUITEMCAPTUREMODE_WEB).Checked = True
            End Select

        Catch e As Exception
            gobjLog.WriteEntry(e, Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' Raised by the printer-capture object when a print job starts; ProcessCapture is given the
    ''' job's group file name.
    ''' </summary>
    Private Sub pdfPrinter_StarDoc(ByVal GroupFileName As String)

        Try
            ActivityLapse = 0

            ' Set the printing flag in case the user tries to print something by the
            ' time we have completed executing the subsequent Shell command.
            gflgPrinting = True

            ' Once PXCapComplete returns, the FileMapping will close - however, we don't
            ' want this to close until the Image is written to disk.
            ProcessCapture(GroupFileName)

            ' The shared diagnostic dialog is optional; when it exists it is shown and reset to
            ' page 1.
            If Not (gobjDiagForm Is Nothing) Then
                RestoreDialog(gobjDiagForm)
                gobjDiagForm.UpdateStatus(1)
            End If

        Catch e As Exception
            gobjLog.WriteEntry(e, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Reports each new page number to the diagnostic dialog, if one is open.
    ''' </summary>
    Private Sub pdfPrinter_StartPage(ByVal PageNumber As Integer)

        Try
            ActivityLapse = 0


            If Not (gobjDiagForm Is Nothing) Then
                gobjDiagForm.UpdateStatus(PageNumber)
            End If

        Catch e As Exception
            gobjLog.WriteEntry(e, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the finished group file to the diagnostic dialog and finalizes its status.
    ''' </summary>
    Private Sub pdfPrinter_EndDoc(ByVal GroupFileName As String)

        Try
            ActivityLapse = 0

            If Not (gobjDiagForm Is Nothing) Then
                RestoreDialog(gobjDiagForm)
                gobjDiagForm.AddPrintDocument(GroupFileName)
                gobjDiagForm.FinalizeCaptureStatus()
            End If

        Catch e As Exception
            gobjLog.WriteEntry(e, Nothing)
        End Try

        ' Cleared outside the Try, so a failure in the dialog updates cannot leave printing marked
        ' as busy.
        gflgPrinting = False
    End Sub

    ''' <summary>
    ''' Brings the dialog back from minimized, raises it and repaints it so that the capture
    ''' progress is visible.
    ''' </summary>
    Private Sub RestoreDialog(ByRef pDiagForm As frmDialog)

        If pDiagForm.WindowState = FormWindowState.Minimized Then
            pDiagForm.WindowState = FormWindowState.Normal
        End If

        pDiagForm.BringToFront()
        pDiagForm.Refresh()

    End Sub

    ''' <summary>
    ''' Example: the fixed prefix and suffix used for the login text add 25 characters, so names of
    ''' up to 38 characters fit and longer ones are cut at the 63rd character.
    ''' </summary>
    Private Sub SetTrayText(ByVal pText As String)
        ' Shorter text is assigned unchanged.
        If pText.Length > 63 Then pText = pText.Substring(0, 63)
        sysTray.Text = pText
    End Sub


#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Each tick starts PollTNBlocks and PollUserData on thread-pool threads and then runs
    ''' ClearLogs on the UI thread.
    ''' </summary>
    Private Sub tmrUserTNPoll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUserTNPoll.Tick

        ' This timer poll resides here to ensure that redundant polls don't happen
        '  when forms are open.

        Dim lobjPollTNBlocks As PollTNBlocksDelegate
        Dim lobjPollUserData As PollUserDataDelegate


        ' There is no busy check here, so if a poll outlasts the interval, a new one starts
        ' alongside it.
        lobjPollTNBlocks = New PollTNBlocksDelegate(AddressOf PollTNBlocks)
        lobjPollTNBlocks.BeginInvoke(Nothing, Nothing)

        lobjPollUserData = New PollUserDataDelegate(AddressOf PollUserData)
        lobjPollUserData.BeginInvoke(Nothing, Nothing)

        ' Let's cleanup the logs here
        ClearLogs()

    End Sub

    ''' <summary>
    ''' Runs PollPackages on the UI thread, so the file moves happen inside the tick, then shows the
    ''' scan tip once.
    ''' </summary>
    Private Sub tmrPackagePoll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPackagePoll.Tick

        Call PollPackages()


        ' The balloon asks for a 3000 ms display time, and the flag below keeps it from showing
        ' again.
        If mflgScanTipDisplayed = False Then
            sysScanTray.ShowBalloonTip(3000, "GaltaTec Scanning", "Click here to Scan with GaltaTec", ToolTipIcon.Info)
        End If

        ' Set on every tick, so the balloon is attempted only on the first.
        mflgScanTipDisplayed = True

    End Sub

    Private Sub frmMain_Closing( _
     ByVal sender As Object, _
     ByVal e As System.ComponentModel.CancelEventArgs) _
      Handles MyBase.Closing

    End Sub

    ''' <summary>
    ''' Ticks once a minute while communal mode is on.
    ''' </summary>
    Private Sub tmrCommunal_Tick( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs) Handles tmrCommunal.Tick

        ' Going through the property, not the field, makes each tick check the timeout.
        ActivityLapse = mintActivityLapse + 1

    End Sub

    ''' <summary>
    ''' Raised by the cUser held in mobjUser; keeps the menu, the tray icon and the open dialogs in
    ''' step with the login.
    ''' </summary>
    Private Sub mobjUser_LoginChanged() _
      Handles mobjUser.LoginChanged

        ' Runs first, so the menu is correct before the dialogs are updated or closed.
        ResolveMenuState()

        If gobjCurrentUser.LoggedIn = True Then
            ' These things happen when the user logs in.
            ActivityLapse = 0
            sysTray.Icon = mMainIcon
            ' NotifyIcon.Text is limited to 63 characters on .NET Framework 4.0, and a longer
            ' string throws ArgumentException, so the text is cut to fit.
            SetTrayText("GaltaTec - " & gobjCurrentUser.RHAName & " is logged in.")
            ' UpdateDialogs runs after the icon and text change, for the user who just logged in.
            UpdateDialogs()

        Else
            ' These things happen when the user logs out.
            CloseDialogs()
            ' The no-user text fits within the tray limit, so it is assigned directly.
            sysTray.Icon = mOffIcon
            sysTray.Text = "GaltaTec - No user logged in."
        End If

    End Sub

    ''' <summary>
    ''' Refreshing on Popup means every opening shows the current devices and login, even if no
    ''' event reported the change.
    ''' </summary>
    Private Sub mobjSysTrayMenu_Popup( _
     ByVal sender As Object, _
     ByVal e As System.EventArgs) _
       Handles mobjSysTrayMenu.Popup

        ResolveMenuState()

    End Sub

    ''' <summary>
    ''' Only hides the form; the application keeps running in the tray.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Hide()
    End Sub
    ''' <summary>
    ''' The form shows once on load; the splash timer hides it again after one interval.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        splashTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' The timer is disabled before hiding so that it fires only once.
    ''' </summary>
    Private Sub splashTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles splashTimer.Tick
        splashTimer.Enabled = False
        Me.Hide()
        Exit Sub
    End Sub
#End Region

End Class
