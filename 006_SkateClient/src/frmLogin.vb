''' <summary>
''' Collects an ID and password from two text boxes and a working-from-home checkbox, then hides
''' itself so the caller can read the results through the properties. OK hides the form only when
''' both boxes are non-empty, and it clears the cancel flag. Cancel always hides the form and sets
''' that flag.
''' </summary>
Public Class frmLogin

    Private mstrRHAID As String = ""
    Private mstrPassword As String = ""
    Private mflgCancel As Boolean = False
    Private mflgWorkingFromHome As Boolean = False
    Public Property RHAID() As String
        Get
            RHAID = mstrRHAID
        End Get
        Set(ByVal Value As String)
            mstrRHAID = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Password = mstrPassword
        End Get
        Set(ByVal Value As String)
            mstrPassword = Value
        End Set
    End Property
    Public ReadOnly Property Cancel() As Boolean
        Get
            Cancel = mflgCancel
        End Get
    End Property
    Public ReadOnly Property WorkingFromHome() As Boolean
        Get
            WorkingFromHome = mflgWorkingFromHome
        End Get
    End Property
    ''' <summary>
    ''' Copies both text boxes into the backing fields only when neither is empty. On failure, the
    ''' fields keep whatever they held before.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        If txtRHAID.Text.Length = 0 Or txtPassword.Text.Length = 0 Then
            ValidateInput = False
        Else
            mstrRHAID = txtRHAID.Text
            mstrPassword = txtPassword.Text
            ValidateInput = True
        End If
    End Function


    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If ValidateInput() Then
            mflgCancel = False
            ' Hiding rather than closing leaves the form instance alive, so the caller can still
            ' read Cancel, RHAID and Password.
            Me.Hide()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        mflgCancel = True
        Me.Hide()
    End Sub

    Private Sub txtRHAID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRHAID.TextChanged

    End Sub

    Private Sub chkWorkingFromHome_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkWorkingFromHome.CheckedChanged
        ' The flag mirrors the checkbox on every change, so it holds the last ticked state when
        ' the caller reads WorkingFromHome.
        mflgWorkingFromHome = chkWorkingFromHome.Checked
    End Sub
End Class
