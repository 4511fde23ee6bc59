' Lets a user reorder and delete the documents of one capture list in a dialog. Initialize
' rebuilds a private list from the caller's documents and fills lstDocList with one label per
' document, so list box index i and mobjDocList index i name the same document. MoveUp, MoveDown
' and Delete keep that pairing by changing both in step. Deleted documents collect in a fresh
' deletion list. Initialize must run before any button is used, because those methods rely on
' mobjDocList and mobjDeletedList. After the dialog closes, the caller checks Cancelled and then
' reads DocumentList and DeletionList.
Imports SkateLib

Public Class frmEditDocList
    ''' <summary>
    ''' Stays False unless Cancel is pressed, and OK sets it back to False.
    ''' </summary>
    Private mflgCancelled As Boolean = False
    Private mobjDocList As CaptureDocList
    Private mobjDeletedList As CaptureDocList


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Indicates whether the form was cancelled before exit.
    ''' </summary>
    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return mflgCancelled
        End Get


    End Property


    ''' <summary>
    ''' Returns the edited document list.
    ''' </summary>
    ''' <remarks>If the Edit list was cancelled, this value is undefined</remarks>
    Public Property DocumentList() As CaptureDocList
        Get
            Return mobjDocList
        End Get
        Set(ByVal value As CaptureDocList)
            mobjDocList = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the list of deleted documents.
    ''' </summary>
    Public Property DeletionList() As CaptureDocList
        Get
            Return mobjDeletedList
        End Get
        Set(ByVal value As CaptureDocList)
            mobjDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Place the required data into the edit form and initialize it for editing.
    ''' </summary>
    Public Sub Initialize(ByRef pDocList As CaptureDocList, ByVal pTrackNo As Integer)

        Dim i As Integer = 0
        Dim objDoc As CaptureDoc

        ' Recreated on each call so deletions from an earlier edit session are not carried over.
        mobjDeletedList = New CaptureDocList

        If pTrackNo > 0 Then
            Me.Text = "GaltaTec - Edit Document List for " & pTrackNo.ToString
        Else
            Me.Text = "GaltaTec - Edit Document List"
        End If

        ' Each document's fields are passed to Add with -1 as the last argument, rebuilding the
        ' list in the caller's order; moves and removals then act on this list, not on the
        ' pDocList container.
        mobjDocList = New CaptureDocList
        Me.lstDocList.Items.Clear()

        For i = 0 To pDocList.Count - 1
            objDoc = pDocList.Item(i)
            mobjDocList.Add(objDoc.CaptureType, objDoc.CaptureDate, objDoc.NumPages, objDoc.SourcePath, objDoc.ImageFilePath, objDoc.TextFilePath, _
                                objDoc.PrintStatus, objDoc.DocumentName, objDoc.DocumentLabel, -1)
            ' The label is shown when it is set, otherwise the document name, so a document with
            ' an empty label appears under its name.
            If objDoc.DocumentLabel.Length > 0 Then
                Me.lstDocList.Items.Add(objDoc.DocumentLabel)
            Else
                Me.lstDocList.Items.Add(objDoc.DocumentName)
            End If
        Next

    End Sub

    Private Sub MoveUp()
        Dim strTemp As String = ""
        Dim lngSelected As Integer = 0
        Dim lngMove As Integer = 0

        ' An index below 1 means either nothing is selected (-1) or the first item is selected,
        ' and neither can move up.
        If Me.lstDocList.SelectedIndex < 1 Then
            Return
        End If

        If Me.lstDocList.Items.Count < 2 Then
            Return
        End If

        lngSelected = Me.lstDocList.SelectedIndex
        lngMove = lngSelected - 1

        ' Swaps the two display strings, then moves the matching entry in mobjDocList so the two
        ' lists stay aligned.
        strTemp = Me.lstDocList.Items.Item(lngSelected).ToString
        Me.lstDocList.Items.Item(lngSelected) = Me.lstDocList.Items.Item(lngMove)
        Me.lstDocList.Items.Item(lngMove) = strTemp

        ' The selection follows the moved item so repeated clicks keep moving the same document.
        Me.lstDocList.SelectedIndex = lngMove

        mobjDocList.Move(lngSelected, lngMove)
    End Sub

    Private Sub MoveDown()
        Dim strTemp As String = ""
        Dim lngSelected As Integer = 0
        Dim lngMove As Integer = 0

        ' Checked first so that an empty list, where SelectedIndex -1 equals Count - 1, also
        ' returns here.
        If Me.lstDocList.SelectedIndex = Me.lstDocList.Items.Count - 1 Then
            Return
        End If

        If Me.lstDocList.SelectedIndex = -1 Then
            Return
        End If

        If Me.lstDocList.Items.Count < 2 Then
            Return
        End If

        lngSelected = Me.lstDocList.SelectedIndex
        lngMove = lngSelected + 1

        strTemp = Me.lstDocList.Items.Item(lngSelected).ToString
        Me.lstDocList.Items.Item(lngSelected) = Me.lstDocList.Items.Item(lngMove)
        Me.lstDocList.Items.Item(lngMove) = strTemp

        Me.lstDocList.SelectedIndex = lngMove

        mobjDocList.Move(lngSelected, lngMove)

    End Sub

    Private Sub Delete()
        Dim lngSelected As Integer = 0
        Dim lngNewSelect As Integer = 0

        If Me.lstDocList.SelectedIndex = -1 Then
            Return
        End If

        If mobjDocList.Count = 0 Then
            Return
        End If

        ' The last remaining document cannot be removed; this also keeps lngNewSelect from
        ' becoming -1 below.
        If mobjDocList.Count = 1 Then
            MessageBox.Show("At least one document is required for a transaction. This document cannot be deleted.", "GaltaTec")
            Return
        End If

        lngSelected = Me.lstDocList.SelectedIndex

        If lngSelected = -1 Then
            Return
        End If

        ' Removing the last item selects the one before it; otherwise the same index now holds the
        ' next item. With three items, deleting index 2 selects 1, and deleting index 0 selects
        ' the former index 1, now at 0.
        If lngSelected = Me.lstDocList.Items.Count - 1 Then
            lngNewSelect = lngSelected - 1
        Else
            lngNewSelect = lngSelected
        End If

        ' Added to the deletion list before Remove, while index lngSelected still names that
        ' document.
        mobjDeletedList.Add(mobjDocList.Item(lngSelected), -1)
        mobjDocList.Remove(lngSelected)

        Me.lstDocList.Items.RemoveAt(lngSelected)

        Me.lstDocList.SelectedIndex = lngNewSelect

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closing without setting a result leaves Cancelled True for the caller to see.
        mflgCancelled = True
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        mflgCancelled = False
        ' Setting the result ends the dialog with Cancelled False, and the caller then reads DocumentList and
        ' DeletionList; Hide alone would leave the owner disabled under Mono.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub tsbtnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnMoveUp.Click
        MoveUp()
    End Sub

    Private Sub tsbtnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnMoveDown.Click
        MoveDown()
    End Sub

    Private Sub tsbtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnDelete.Click
        Delete()
    End Sub


End Class
