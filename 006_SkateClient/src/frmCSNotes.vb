' Lists a coversheet's notes by subject, shows the body of the chosen note, and adds, edits or
' deletes notes through the frmCSNotesEdit dialog. Each change goes first to
' basMain.UpdateCoversheetNote with a "NEW", "UPDATE" or "DELETE" action and the default server's
' ID. The local collection and the list are refreshed only when that call returns True. List
' positions match collection positions, so a selected index maps straight to a note. NotesChanged
' tells the caller whether any change went through.
Imports SkateLib

Public Class frmCSNotes
    Dim mobjNotes As cNotes
    Dim mobjSelectedNote As cNote
    Dim mflgChanged As Boolean = False

    ''' <summary>
    ''' Setting the collection rebuilds the list at once. It must be set, through Initialize, before
    ''' any button or list event runs, because DisplayNotes reads its Count.
    ''' </summary>
    Public Property CoversheetNotes() As SkateLib.cNotes
        Get
            Return mobjNotes
        End Get
        Set(ByVal pvalue As SkateLib.cNotes)
            mobjNotes = pvalue
            DisplayNotes()
        End Set
    End Property

    ''' <summary>
    ''' Keeps the body box and the Edit and Delete buttons in step with the selection; Nothing
    ''' clears the body and disables both buttons.
    ''' </summary>
    Public Property SelectedNote() As SkateLib.cNote
        Get
            Return mobjSelectedNote
        End Get
        Set(ByVal pvalue As SkateLib.cNote)
            mobjSelectedNote = pvalue
            If mobjSelectedNote IsNot Nothing Then
                txtBody.Text = mobjSelectedNote.Body
                cmdEdit.Enabled = True
                cmdDelete.Enabled = True
            Else
                txtBody.Text = ""
                cmdEdit.Enabled = False
                cmdDelete.Enabled = False
            End If
        End Set
    End Property

    Public ReadOnly Property NotesChanged() As Boolean
        Get
            Return mflgChanged
        End Get
    End Property

    Public Sub Initialize(ByRef pNotes As cNotes)
        CoversheetNotes = pNotes
    End Sub

    ''' <summary>
    ''' Rebuilds the list in collection order and reselects the current note by NoteID, so a refresh
    ''' keeps the user's place. For example, if the selected note's ID matches the third item, index
    ''' 2 is reselected. With no match the index becomes -1, which the change handler ignores.
    ''' </summary>
    Private Sub DisplayNotes()
        Dim intI As Integer = 0
        Dim intSelectedIndex As Integer = -1

        lstNotes.Items.Clear()
        If mobjNotes.Count = 0 Then Exit Sub

        For intI = 0 To mobjNotes.Count - 1
            lstNotes.Items.Add(mobjNotes.Item(intI).Subject)
            If mobjSelectedNote IsNot Nothing Then
                If mobjSelectedNote.NoteID = mobjNotes.Item(intI).NoteID Then intSelectedIndex = intI
            End If
        Next

        lstNotes.SelectedIndex = intSelectedIndex
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim objNew As New frmCSNotesEdit

        objNew.InitializeAdd()
        objNew.ShowDialog(Me)

        If Not objNew.Canceled Then 'Add
            Dim objNote As cNote = objNew.Note
            ' The note gets its identity before the server call, so the same NoteID is used both
            ' remotely and in the local collection.
            objNote.NoteID = Guid.NewGuid
            objNote.NoteTypeID = 1
            objNote.UserID = gobjCurrentUser.RHAID

            Dim flgAdded As Boolean = basMain.UpdateCoversheetNote(objNote, "NEW", gobjCurrentUser.ServerList.DefaultServer.ServerID)
            gobjCurrentUser.Save()

            If flgAdded Then
                mobjNotes.Add(objNote.NoteID, objNote.NoteTypeID, objNote.UserID, objNote.Subject, objNote.Body)
                DisplayNotes()
                mflgChanged = True
            End If
        End If
        objNew.Dispose()
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim objEdit As New frmCSNotesEdit
        Dim strMessage As String = ""

        If mobjSelectedNote Is Nothing Then
            strMessage = "You must first select a note from the list to edit."
            MessageBox.Show(strMessage, "GaltaTec Coversheet Notes", MessageBoxButtons.OK)
            Exit Sub
        End If

        ' The dialog edits mobjSelectedNote itself, so its Subject and Body already hold the new
        ' text when the update is sent. Canceled is read before Dispose.
        objEdit.InitializeEdit(mobjSelectedNote)
        objEdit.ShowDialog(Me)
        Dim flgCanceled As Boolean = objEdit.Canceled
        objEdit.Dispose()
        If flgCanceled Then Exit Sub

        If basMain.UpdateCoversheetNote(mobjSelectedNote, "UPDATE", gobjCurrentUser.ServerList.DefaultServer.ServerID) Then
            DisplayNotes()
            mflgChanged = True
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim strMessage As String = ""

        If mobjSelectedNote Is Nothing Then
            strMessage = "You must first select a note from the list to edit."
            MessageBox.Show(strMessage, "GaltaTec Coversheet Notes", MessageBoxButtons.OK)
            Exit Sub
        End If

        strMessage = "You are about to permanently delete the note entitled, """ & mobjSelectedNote.Subject & ". Do you wish to delete this note?"
        ' Any answer other than Yes, including Cancel, leaves the note alone.
        If MessageBox.Show(strMessage, "GaltaTec - Delete Note?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub

        If basMain.UpdateCoversheetNote(mobjSelectedNote, "DELETE", gobjCurrentUser.ServerList.DefaultServer.ServerID) Then
            mobjNotes.Remove(mobjSelectedNote)
            ' Clearing the selection before the rebuild means no NoteID matches. The list then
            ' shows nothing selected, and Edit and Delete are disabled.
            SelectedNote = Nothing
            DisplayNotes()
            mflgChanged = True
        End If
    End Sub

    Private Sub lstNotes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstNotes.SelectedIndexChanged
        ' An index of -1 comes from a cleared list or an unmatched refresh and is skipped.
        If lstNotes.SelectedIndex < 0 Then Exit Sub
        Me.SelectedNote = mobjNotes.Item(lstNotes.SelectedIndex)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
