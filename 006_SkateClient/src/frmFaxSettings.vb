' Lets the user set how a package is faxed: a destination code from the server's list, or a manual
' fax number, plus optional cover sheet text. InitializeDialog must run before the form is shown,
' because it stores the package and server that cmdOK_Click later uses. OK validates, then writes
' the control values back onto the package and closes; Cancel closes without writing anything.
' Every handler sets mainForm.ActivityLapse to 0 so that any activity in the dialog resets the
' main form's idle count.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Public Class frmFaxSettings
    Inherits System.Windows.Forms.Form

    Private mobjSkateItem As SkateLib.SkatePackage
    Private mobjServer As cServer

    ''' <summary>
    ''' Copies the package's current fax values into the controls and keeps both references for
    ''' cmdOK_Click.
    ''' </summary>
    Public Sub InitializeDialog(ByRef pSkateItem As SkateLib.SkatePackage, ByRef pServer As cServer)
        Dim intCount As Integer = 0
        Dim idxDestCodeSelected As Integer = 0
        Dim objDestCode As cDestCode

        mobjSkateItem = pSkateItem
        mobjServer = pServer

        ' populate the destination codes
        cboDestCodes.Items.Clear()
        ' "(none)" takes index 0, so each destination code sits one place after its list position;
        ' for example, DestinationCodes item 2 shows at combo index 3.
        cboDestCodes.Items.Add("(none)")
        If mobjServer.DestinationCodes.Count > 0 Then
            For intCount = 0 To mobjServer.DestinationCodes.Count - 1
                objDestCode = mobjServer.DestinationCodes.Item(intCount)
                cboDestCodes.Items.Add(objDestCode.DestinationCode.ToString & " - " & objDestCode.Description)
                ' If no code matches FaxDestCode, index 0 "(none)" stays selected. If several
                ' match, the last one wins.
                If objDestCode.DestinationCode = mobjSkateItem.FaxDestCode Then
                    ' This is the combo box item previously selected
                    idxDestCodeSelected = intCount + 1
                End If
            Next
        End If
        ' Setting the index raises SelectedIndexChanged, which enables or disables the manual fax
        ' number box to match.
        cboDestCodes.SelectedIndex = idxDestCodeSelected

        txtFaxNumber.Text = mobjSkateItem.FaxNumber

        ' This raises CheckedChanged, which enables the cover sheet group. The package takes the
        ' value only in cmdOK_Click, so Cancel leaves it as it was.
        chkIncludeCover.Checked = mobjSkateItem.IncludeCover

        txtSubject.Text = mobjSkateItem.FaxSubject
        txtTo.Text = mobjSkateItem.FaxTo
        ' An empty FaxFrom is filled with the current user's RHAName.
        If mobjSkateItem.FaxFrom.Length = 0 Then
            txtFrom.Text = gobjCurrentUser.RHAName
        Else
            txtFrom.Text = mobjSkateItem.FaxFrom
        End If
        txtCompany.Text = mobjSkateItem.FaxCompany
        ' A year of 1 is DateTime's minimum, so it is treated as no date and today's date is shown
        ' instead. cmdOK_Click stores Now, not this text.
        If mobjSkateItem.FaxDate.Year > 1 Then
            txtDate.Text = mobjSkateItem.FaxDate
        Else
            txtDate.Text = Format(Now, "MM/dd/yyyy")
        End If
        txtMessage.Text = mobjSkateItem.FaxMessage

    End Sub

    ''' <summary>
    ''' The fax number is checked only when "(none)" is selected (index 0) or nothing is selected
    ''' (index -1). A chosen destination code passes without a number.
    ''' </summary>
    Private Function ValidateData() As Boolean
        If cboDestCodes.SelectedIndex < 1 Then
            ' must specify a fax number manually
            If Not ValidateFaxNumber(txtFaxNumber.Text) Then
                MessageBox.Show("You must select a fax destination, or enter a valid fax number.", "GaltaTec", MessageBoxButtons.OK)
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub chkIncludeCover_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkIncludeCover.CheckedChanged
        ' The cover sheet group is editable only while the box is checked.
        mainForm.ActivityLapse = 0
        gbCoversheet.Enabled = chkIncludeCover.Checked()
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        mainForm.ActivityLapse = 0
        Me.Close()
    End Sub

    Private Sub cboDestCodes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDestCodes.SelectedIndexChanged
        mainForm.ActivityLapse = 0
        ' Only "(none)" at index 0 lets the user type a number by hand.
        If cboDestCodes.SelectedIndex > 0 Then
            ' disable the fax number edit box
            txtFaxNumber.Enabled = False
            lblFaxNumber.Enabled = False
        Else
            txtFaxNumber.Enabled = True
            lblFaxNumber.Enabled = True
        End If
    End Sub


    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        mainForm.ActivityLapse = 0
        If ValidateData() Then
            With mobjSkateItem
                If cboDestCodes.SelectedIndex > 0 Then
                    ' Subtracting 1 undoes the "(none)" offset. This relies on DestinationCodes
                    ' having the same order and count as when the combo was filled.
                    .FaxDestCode = mobjServer.DestinationCodes.Item(cboDestCodes.SelectedIndex - 1).DestinationCode
                Else
                    .FaxDestCode = 0
                End If
                ' The typed number is stored, after StripNumeric, even when a destination code was
                ' chosen.
                .FaxNumber = StripNumeric(Me.txtFaxNumber.Text)
                .IncludeCover = chkIncludeCover.Checked
                ' When the cover sheet is off, the earlier cover fields stay on the package
                ' unchanged.
                If .IncludeCover Then
                    .FaxSubject = txtSubject.Text
                    .FaxTo = txtTo.Text
                    .FaxFrom = txtFrom.Text
                    .FaxCompany = txtCompany.Text
                    .FaxDate = Now
                    .FaxMessage = txtMessage.Text
                End If
            End With
            Me.Close()
        Else
            ' failed validation

        End If
    End Sub

    ''' <summary>
    ''' This and the handlers below it only reset the main form's idle count.
    ''' </summary>
    Private Sub frmFaxSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mainForm.ActivityLapse = 0
    End Sub

    Private Sub cboDestCodes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDestCodes.Click
        mainForm.ActivityLapse = 0
    End Sub


    Private Sub txtFaxNumber_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFaxNumber.TextChanged
        mainForm.ActivityLapse = 0
    End Sub

    Private Sub txtSubject_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSubject.TextChanged
        mainForm.ActivityLapse = 0
    End Sub
    Private Sub txtTo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTo.TextChanged
        mainForm.ActivityLapse = 0
    End Sub
    Private Sub txtFrom_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFrom.TextChanged
        mainForm.ActivityLapse = 0
    End Sub
    Private Sub txtCompany_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCompany.TextChanged
        mainForm.ActivityLapse = 0
    End Sub
    Private Sub txtMessage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMessage.TextChanged
        mainForm.ActivityLapse = 0
    End Sub


End Class
