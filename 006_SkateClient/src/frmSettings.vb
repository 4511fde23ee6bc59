' Loads the shared gobjSettings values into the dialog's controls, lets the user edit them, and
' copies them back and saves when OK is pressed. Initialize fills the controls, builds the scanner
' list from the TWAIN sources and the camera list from DirectShow video input devices, and caches
' the communal values. cmdOK_Click validates, copies the controls back, saves, and compares
' against that cache to decide whether to show the restart notice. The resolution drop-downs store
' fixed numbers that are mapped to and from list positions, and a separate button starts a
' background user profile refresh that a flag keeps from overlapping.
Imports DTI.ImageMan.Twain
Imports AForge.Video.DirectShow
Public Class frmSettings

    ''' <summary>
    ''' Height and button top for the default and expanded layouts; both pairs differ by 182
    ''' (674-492, 613-431), so the buttons stay 61 above the bottom edge in either layout.
    ''' </summary>
    Private DEF_FORMHEIGHT As Integer = 492
    Private EXP_FORMHEIGHT As Integer = 674
    Private DEF_BUTTONTOP As Integer = 431
    Private EXP_BUTTONTOP As Integer = 613
  
    Private mflgExpanded As Boolean = False

    Private mflgCommunalMode As Boolean 'Cached communal mode setting at first initialization - used to diagnose whether user must restart GaltaTec if communal mode changed
    Private mintCommunalTimeout As Integer 'Cached communal timeout setting at first initialization - used to diagnose whether user must restart GaltaTec if communal timeout changed

    'Flag whether the user profiles are currently being refreshed - used to prevent overlapped processing
    Private mflgUpdatingProfile As Boolean = False

#Region "Initialization"

    ''' <summary>
    ''' Must run before the user edits anything, because it fills the communal cache that
    ''' CommunalChanged compares against after saving.
    ''' </summary>
    Public Sub Initialize()

        mflgCommunalMode = gobjSettings.CommunalMode
        mintCommunalTimeout = gobjSettings.CommunalTimeout

        chkBypassProxy.Checked = gobjSettings.BypassProxy
        txtProxyServer.Text = gobjSettings.ProxyServer
        txtProxyUserName.Text = gobjSettings.ProxyUserName
        txtProxyPWD.Text = gobjSettings.ProxyPWD

        chkCommunal.Checked = gobjSettings.CommunalMode
        txtTimeout.Text = gobjSettings.CommunalTimeout.ToString

        ResolveScannerList() 'Populate scanner list with installed TWAIN devices
        ResolveCameraList() 'Populate camera list with installed webcams
        ' Color depth is stored as a list position, so the saved number must lie within
        ' cboScannerColors' item range or setting SelectedIndex throws.
        cboScannerColors.SelectedIndex = gobjSettings.ScanColorDepth

        chkHidePrintDiag.Checked = gobjSettings.HidePrintDialog

        chkAppendAutoOn.Checked = gobjSettings.AppendAutoOn

        txtUploadLimit.Text = gobjSettings.UploadFileSizeLimit.ToString
        txtCustomPrintRes.Text = gobjSettings.CustomPrintResolution.ToString

        chkHomeMode.Checked = gobjSettings.HomeMode

        'Duplex preference
        Select Case gobjSettings.ScanDuplexMode
            ' Any stored value other than the two explicit modes selects the prompt option.
            Case cSettings.skScanDuplexMode.DuplexDisabled
                optDuplexDisabled.Checked = True
            Case cSettings.skScanDuplexMode.DuplexEnabled
                optDuplexEnabled.Checked = True
            Case Else
                optDuplexPrompt.Checked = True
        End Select

        ' Maps the stored resolution to a list position, for example 150 to index 2; an unlisted
        ' value such as 120 falls back to index 0, which cmdOK_Click then saves as 75.
        Select Case gobjSettings.FailoverScanResolution
            Case 75
                cboMinScanRes.SelectedIndex = 0
            Case 100
                cboMinScanRes.SelectedIndex = 1
            Case 150
                cboMinScanRes.SelectedIndex = 2
            Case 200
                cboMinScanRes.SelectedIndex = 3
            Case Else
                cboMinScanRes.SelectedIndex = 0
        End Select

        ' Same mapping for print resolution, except an unlisted value falls back to index 1 (200).
        Select Case gobjSettings.DefaultPrintResolution
            Case 100
                cboDefPrintRes.SelectedIndex = 0
            Case 200
                cboDefPrintRes.SelectedIndex = 1
            Case 300
                cboDefPrintRes.SelectedIndex = 2
            Case 600
                cboDefPrintRes.SelectedIndex = 3
            Case Else
                cboDefPrintRes.SelectedIndex = 1
        End Select

    End Sub

    ''' <summary>
    ''' Fills cboScanners with each TWAIN source's product name and preselects the one whose name
    ''' matches DefaultScannerID.
    ''' </summary>
    Private Sub ResolveScannerList()

        Dim objTWAINAdapter As Identity
        Dim intScannerIndex As Integer = -1
        Dim intDefScanIndex As Integer = -1
        Dim intNumScanners As Integer = 0

        cboScanners.Items.Clear()

        ' The count reported by the main form decides whether the drop-downs are enabled, while
        ' the items themselves come from gobjTwain.Sources.
        intNumScanners = basMain.mainForm.GetTWAINCount
        If intNumScanners = 0 Then
            cboScanners.Enabled = False
            cboScannerColors.Enabled = False 'Disable color depth drop down
        Else
            cboScanners.Enabled = True 'Enable scanner drop down
            cboScannerColors.Enabled = True 'Enable color depth drop down

            For Each objTWAINAdapter In gobjTwain.Sources
                ' Starts at -1 and increments before adding, so it always equals the position of
                ' the item just added.
                intScannerIndex += 1
                cboScanners.Items.Add(objTWAINAdapter.ProductName)
                If objTWAINAdapter.ProductName = gobjSettings.DefaultScannerID Then
                    intDefScanIndex = intScannerIndex
                End If
            Next

            ' With exactly one scanner it is selected even if its name does not match the saved
            ' default.
            If intNumScanners = 1 Then
                intDefScanIndex = 0
            End If
            ' If nothing matched and there are several scanners, -1 leaves the list without a
            ' selection.
            cboScanners.SelectedIndex = intDefScanIndex

        End If

    End Sub

    ''' <summary>
    ''' Same pattern for webcams, except the index counts up from 0 after each add and enumeration
    ''' errors are logged instead of propagated.
    ''' </summary>
    Private Sub ResolveCameraList()

        Dim objCamera As FilterInfo
        Dim objCameras As FilterInfoCollection
        Dim intIndex As Integer = 0
        Dim intDefCamIndex As Integer = -1

        cboCameras.Items.Clear()

        Try

            ' If enumeration throws, the list stays empty and intDefCamIndex stays -1.
            objCameras = New FilterInfoCollection(FilterCategory.VideoInputDevice)

            If objCameras.Count = 0 Then
                cboCameras.Enabled = False
                Exit Sub
            Else
                cboCameras.Enabled = True 'Enable camera drop down
                For Each objCamera In objCameras
                    cboCameras.Items.Add(objCamera.Name)
                    If objCamera.Name = gobjSettings.DefaultCameraID Then
                        intDefCamIndex = intIndex
                    End If
                    intIndex += 1
                Next
                If objCameras.Count = 1 Then
                    intDefCamIndex = 0
                End If
            End If

        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

        ' Kept outside the first Try so a selection is still attempted after an enumeration
        ' failure; any exception from setting the index is discarded.
        Try
            cboCameras.SelectedIndex = intDefCamIndex
        Catch ex As Exception
            'Do nothing
        End Try

    End Sub

    ''' <summary>
    ''' Checking the bypass box greys out the server, user name and password fields with their
    ''' labels; unchecking re-enables all six controls.
    ''' </summary>
    Private Sub chkBypassProxy_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBypassProxy.CheckedChanged

        If chkBypassProxy.Checked Then
            lblProxyServer.Enabled = False
            txtProxyServer.Enabled = False
            lblProxyUserName.Enabled = False
            txtProxyUserName.Enabled = False
            lblProxyPWD.Enabled = False
            txtProxyPWD.Enabled = False
        Else
            lblProxyServer.Enabled = True
            txtProxyServer.Enabled = True
            lblProxyUserName.Enabled = True
            txtProxyUserName.Enabled = True
            lblProxyPWD.Enabled = True
            txtProxyPWD.Enabled = True
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Writes every control back into gobjSettings only after ValidateInput passes; a failed
    ''' validation leaves the form open and nothing changed.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim strMsg As String = ""

        If Not ValidateInput() Then Exit Sub

        gobjSettings.UploadFileSizeLimit = txtUploadLimit.Text
        gobjSettings.AppendAutoOn = chkAppendAutoOn.Checked
        gobjSettings.HidePrintDialog = chkHidePrintDiag.Checked
        ' SelectedItem is Nothing when no device is selected, so the stored default device ID
        ' becomes Nothing in that case.
        gobjSettings.DefaultScannerID = cboScanners.SelectedItem
        gobjSettings.DefaultCameraID = cboCameras.SelectedItem
        gobjSettings.ScanColorDepth = cboScannerColors.SelectedIndex

        gobjSettings.BypassProxy = chkBypassProxy.Checked
        gobjSettings.ProxyServer = txtProxyServer.Text
        gobjSettings.ProxyUserName = txtProxyUserName.Text
        gobjSettings.ProxyPWD = txtProxyPWD.Text

        gobjSettings.CommunalMode = chkCommunal.Checked
        gobjSettings.CommunalTimeout = SkateLib.Utilities.StringToInt(txtTimeout.Text)

        ' Bit depth is not editable on this form and is written as 8 on every save.
        gobjSettings.ScanBitDepth = 8
        gobjSettings.CustomPrintResolution = basUtilities.StringToInt(txtCustomPrintRes.Text)

        gobjSettings.HomeMode = chkHomeMode.Checked

        If optDuplexDisabled.Checked Then
            gobjSettings.ScanDuplexMode = cSettings.skScanDuplexMode.DuplexDisabled
        ElseIf optDuplexEnabled.Checked Then
            gobjSettings.ScanDuplexMode = cSettings.skScanDuplexMode.DuplexEnabled
        Else
            gobjSettings.ScanDuplexMode = cSettings.skScanDuplexMode.DuplexPrompt
        End If

        ' Inverse of the mapping in Initialize: positions 0 to 3 become 75, 100, 150 and 200, and
        ' anything else becomes 75.
        Select Case cboMinScanRes.SelectedIndex
            Case 0
                gobjSettings.FailoverScanResolution = 75
            Case 1
                gobjSettings.FailoverScanResolution = 100
            Case 2
                gobjSettings.FailoverScanResolution = 150
            Case 3
                gobjSettings.FailoverScanResolution = 200
            Case Else
                gobjSettings.FailoverScanResolution = 75
        End Select

        Select Case cboDefPrintRes.SelectedIndex
            Case 0
                gobjSettings.DefaultPrintResolution = 100
            Case 1
                gobjSettings.DefaultPrintResolution = 200
            Case 2
                gobjSettings.DefaultPrintResolution = 300
            Case 3
                gobjSettings.DefaultPrintResolution = 600
            Case Else
                gobjSettings.DefaultPrintResolution = 200
        End Select

        ' The restart notice appears only when Save returns True and a communal value differs from
        ' the cached one; the form closes whether or not saving succeeded.
        If gobjSettings.Save() Then
            'Diagnose whether communal mode or timeout have been altered
            If CommunalChanged() Then
                strMsg = "Changes were made to the Communal settings. In order for these changes to take effect, GaltaTec must be stopped and re-started."
                MessageBox.Show(strMsg, "GaltaTec Settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

        'Close the form
        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'Close the form
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only the timeout is checked: a non-numeric entry, including an empty box, is rejected only
    ''' while communal mode is checked.
    ''' </summary>
    Private Function ValidateInput() As Boolean

        Dim strMsg As String = ""
        Dim intTimeout As Integer = 0

        If Not IsNumeric(txtTimeout.Text) Then
            If Not chkCommunal.Checked Then
                'Communal mode not selected - no need to validate timeout
                Return True
            End If
            strMsg = "A valid numeric value is required for the ""Log user out..."" timeout field."
            MessageBox.Show(strMsg, "GaltaTec Settings", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Discards every typed character that is neither a digit nor a control key such as backspace,
    ''' so typing alone can only produce digits.
    ''' </summary>
    Private Sub txtTimeout_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTimeout.KeyPress

        If Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Private Function CommunalChanged() As Boolean

        'Compare communal mode and timeout attributes versus their values when the user opens up this form.
        'If there have been any changes, GaltaTec will be forced to pop a dialog on closure that
        'tells the user they must stop and re-start GaltaTec to see their changes.

        If Not (mflgCommunalMode = gobjSettings.CommunalMode) Then
            Return True
        End If

        If Not (mintCommunalTimeout = gobjSettings.CommunalTimeout) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' The button is disabled before the flag check, so it cannot be pressed again while a refresh
    ''' is pending.
    ''' </summary>
    Private Sub cmdUpdateProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdateProfile.Click

        cmdUpdateProfile.Enabled = False

        'Get out if update process is running already
        If mflgUpdatingProfile Then
            Exit Sub
        End If
        mflgUpdatingProfile = True

        'Update the user profile in the background
        Dim objUIDelegate As New PollUserDataDelegate(AddressOf PollUserDataOverride)
        ' BeginInvoke runs PollUserDataOverride on a thread pool thread and returns at once, with
        ' no completion callback or state object.
        objUIDelegate.BeginInvoke(Nothing, Nothing)

    End Sub

End Class
