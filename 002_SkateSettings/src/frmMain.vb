' Edits the settings held by a cSettings object loaded from "skate.net.config" and writes them
' back. Load copies each setting into the controls, and OK validates the controls and copies them
' back before saving. The communal section is hidden until Ctrl+Shift+tilde expands the form, and
' the timeout is only checked while it is shown. The delete button removes every .xml file in the
' settings' users directory. Both OK and delete depend on mobjSettings having been set during
' Load.
Imports System.Windows.Forms

Public Class frmMain
    ''' <summary>
    ''' Collapsed and expanded layouts come in pairs: the form grows by 110 pixels and the buttons
    ''' move down by 108, so they stay below the communal frame.
    ''' </summary>
    Dim DEF_FORMHEIGHT As Integer = 360
    Dim EXP_FORMHEIGHT As Integer = 470
    Dim DEF_BUTTONTOP As Integer = 292
    Dim EXP_BUTTONTOP As Integer = 400

    Private mobjSettings As cSettings
    Private mflgExpanded As Boolean = False

    ''' <summary>
    ''' Setting this shows or hides frmeCommunal and moves the buttons and form height to match.
    ''' Load sets it False and the shortcut sets it True, so once expanded it stays expanded for the
    ''' session.
    ''' </summary>
    Friend Property FormExpanded() As Boolean
        Get
            Return mflgExpanded
        End Get
        Set(ByVal Value As Boolean)
            mflgExpanded = Value
            If mflgExpanded Then
                frmeCommunal.Visible = True
                cmdOK.Top = EXP_BUTTONTOP
                cmdCancel.Top = EXP_BUTTONTOP
                Me.Height = EXP_FORMHEIGHT
            Else
                frmeCommunal.Visible = False
                cmdOK.Top = DEF_BUTTONTOP
                cmdCancel.Top = DEF_BUTTONTOP
                Me.Height = DEF_FORMHEIGHT
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checking bypass only greys out the proxy fields. Their text is kept and is still saved by
    ''' OK.
    ''' </summary>
    Private Sub chkBypassProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBypassProxy.CheckedChanged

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

    ''' <summary>
    ''' Validation runs before any value is copied, so a rejected entry leaves mobjSettings
    ''' untouched. The form stays open after either message.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim strMsg As String = ""
        If Not ValidateInput() Then
            Exit Sub
        End If
        mobjSettings.BypassProxy = chkBypassProxy.Checked
        mobjSettings.ProxyServer = txtProxyServer.Text
        mobjSettings.ProxyUserName = txtProxyUserName.Text
        mobjSettings.ProxyPWD = txtProxyPWD.Text
        mobjSettings.DefaultWSURL = txtDefaultURL.Text
        mobjSettings.CommunalMode = chkCommunal.Checked
        ' When the form is collapsed, text that failed IsNumeric can still reach this conversion.
        mobjSettings.CommunalTimeout = SkateLib.Utilities.StringToInt(txtTimeout.Text)
        If mobjSettings.Save Then
            strMsg = "Changes to the GaltaTec Settings were saved. In order for the changes to take effect, you must stop and re-start GaltaTec."
        Else
            strMsg = "Failed to save changes. If this problem persists, please contact customer support."
        End If
        MessageBox.Show(strMsg, "GaltaTec Settings")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.FormExpanded = False
            ' If this constructor throws, mobjSettings stays Nothing, and the handler below
            ' disables the buttons that would use it.
            mobjSettings = New cSettings("skate.net.config", False)
            chkBypassProxy.Checked = mobjSettings.BypassProxy
            txtProxyServer.Text = mobjSettings.ProxyServer
            txtProxyUserName.Text = mobjSettings.ProxyUserName
            txtProxyPWD.Text = mobjSettings.ProxyPWD
            txtDefaultURL.Text = mobjSettings.DefaultWSURL
            chkCommunal.Checked = mobjSettings.CommunalMode
            txtTimeout.Text = mobjSettings.CommunalTimeout.ToString()
        Catch ex As Exception
            ' Without loaded settings, Apply and Delete have nothing to work on, so they are disabled.
            If mobjSettings Is Nothing Then
                cmdOK.Enabled = False
                cmdDeleteProfiles.Enabled = False
            End If
            MessageBox.Show("The GaltaTec Settings could not be loaded. " & ex.Message, "GaltaTec Settings", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a warning and returns False at the first field that fails, so the user sees one
    ''' message per OK click.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim strMsg As String = ""

        ' IsNumeric accepts "45" and rejects "" or "abc". The KeyPress filter below limits what
        ' can be typed, but not every way text can enter the box.
        If Not IsNumeric(txtTimeout.Text) Then
            If FormExpanded Then
                strMsg = "A valid numeric value is required for the ""Log user out..."" timeout field."
                MessageBox.Show(strMsg, "GaltaTec Settings", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Else
                Return True
            End If
        End If

        If txtDefaultURL.Text.Length = 0 Then
            strMsg = "The Activation URL field cannot be empty, and must contain a valid address."
            MessageBox.Show(strMsg, "GaltaTec Settings", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only digits and control characters such as Backspace get through. A '-' or '.' is swallowed,
    ''' so negative or decimal values cannot be typed.
    ''' </summary>
    Private Sub txtTimeout_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTimeout.KeyPress
        If Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Once the form is expanded, the shortcut has nothing left to do.
        If Me.FormExpanded Then
            Exit Sub
        End If

        ' Keys.Oemtilde is the key that carries backtick and tilde, so the shortcut is Ctrl+Shift
        ' plus that key.
        If e.Control And e.Shift And e.KeyCode = Keys.Oemtilde Then
            Me.FormExpanded = True
            e.Handled = True
        End If

    End Sub

    Private Sub cmdDeleteProfiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteProfiles.Click
        Dim strMsg As String = ""
        Dim lstUsers() As String
        Dim intIndex As Integer = 0
        Dim strUserFile As String = ""

        strMsg = "Deleting user profiles will require all GaltaTec users on this machine to re-activate their accounts. Do you still wish to delete user profiles?"

        ' Only Yes continues. No, Cancel and closing the box all leave the profiles in place.
        If MessageBox.Show(strMsg, "GaltaTec Settings", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Try
            ' Only top-level files matching *.xml are removed. An empty directory gives an empty
            ' array, and the success message still follows.
            lstUsers = System.IO.Directory.GetFiles(mobjSettings.UsersDirectory, "*.xml")
            For intIndex = 0 To lstUsers.Length - 1
                strUserFile = lstUsers(intIndex)
                ' If one delete throws, for example on a locked file, the loop stops. Files
                ' deleted before it stay deleted, and later ones remain.
                System.IO.File.Delete(strUserFile)
            Next
        Catch ex As Exception
            strMsg = "An unexpected error was encountered while attempting to delete the user profiles. " & _
            "Make sure the GaltaTec client is not running, and try again."
            MessageBox.Show(strMsg, "GaltaTec Settings", MessageBoxButtons.OK)
            Exit Sub
        End Try

        strMsg = "GaltaTec user profiles were successfully deleted. If GaltaTec is currently running, " & _
        "it must be closed and re-started before these changes take effect."
        MessageBox.Show(strMsg, "GaltaTec Settings", MessageBoxButtons.OK)

    End Sub
End Class
