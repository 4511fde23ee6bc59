' Gathers a subject and body for a coversheet note. The note is either a fresh cNote from
' InitializeAdd or the caller's own note from InitializeEdit, and one of these must run before
' ShowDialog so that mobjNote is set. OK writes both text boxes into that note, so in edit mode
' the caller's object changes directly. Cancel leaves the note untouched.
Imports SkateLib

''' <summary>
''' OK and Cancel set DialogResult, which ends ShowDialog and hides the form without closing it (Hide alone
''' would leave the owner disabled under Mono); the caller reads Canceled and Note once ShowDialog returns.
''' </summary>
Public Class frmCSNotesEdit
    Dim mflgAdding As Boolean = False
    Dim mobjNote As cNote
    Dim mflgCanceled As Boolean = False
    ''' <summary>
    ''' True while an Initialize method fills the text boxes. The TextChanged handlers then skip
    ''' their check, so OK stays disabled until the user types.
    ''' </summary>
    Dim mflgLoading As Boolean = False

    Public Property Adding() As Boolean
        Get
            Return mflgAdding
        End Get
        Set(ByVal pValue As Boolean)
            mflgAdding = pValue
        End Set
    End Property

    Public ReadOnly Property Canceled() As Boolean
        Get
            Return mflgCanceled
        End Get
    End Property

    Public ReadOnly Property Note() As SkateLib.cNote
        Get
            Return mobjNote
        End Get
    End Property

    Public Sub InitializeEdit(ByRef pNote As SkateLib.cNote)
        mflgLoading = True
        txtSubject.Text = pNote.Subject
        txtBody.Text = pNote.Body

        mflgAdding = False
        cmdOK.Enabled = False

        mobjNote = pNote
        mflgLoading = False
    End Sub

    Public Sub InitializeAdd()
        mflgLoading = True
        txtSubject.Text = ""
        txtBody.Text = ""

        mflgAdding = True
        cmdOK.Enabled = False

        mobjNote = New SkateLib.cNote

        mflgLoading = False
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        mflgCanceled = False
        mobjNote.Subject = txtSubject.Text
        mobjNote.Body = txtBody.Text

        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub txtSubject_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSubject.TextChanged
        If mflgLoading Then Exit Sub

        ' OK needs both fields non-empty; a subject of "Hi" with an empty body keeps it disabled.
        cmdOK.Enabled = txtSubject.Text.Length > 0 And txtBody.Text.Length > 0
    End Sub

    Private Sub txtBody_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBody.KeyDown
        If e.KeyCode = Keys.A Then
            ' Modifiers must be exactly Control, so Ctrl+Shift+A does not select all.
            If e.Modifiers = Keys.Control Then
                txtBody.SelectAll()
            End If
        End If
    End Sub

    Private Sub txtBody_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBody.TextChanged
        If mflgLoading Then Exit Sub

        cmdOK.Enabled = txtSubject.Text.Length > 0 And txtBody.Text.Length > 0
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        mflgCanceled = True
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
