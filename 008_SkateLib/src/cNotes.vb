''' <summary>
''' Growable list of notes. Remove finds notes by NoteID, not by reference.
''' </summary>
Public Class cNotes
    Private maNotes() As cNote

    Public Sub New()
        'the default of this class is to create the array with no capacity
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                Count = maNotes.Length
            Catch ex As System.Exception
                Count = 0
            End Try
        End Get
    End Property

    Public Function Add(ByVal pNoteID As Guid, ByVal pNoteTypeID As Integer, ByVal pUserID As String, ByVal pSubject As String, ByVal pBody As String) As cNote
        'add a new note to the array and
        'expand the array for the new element

        'element count is 1 less than the array length
        Dim intNumItems As Integer = Count
        ' Copies into an array one longer, and the new note takes the old Count as its index.
        ReDim Preserve maNotes(intNumItems)
        maNotes(intNumItems) = New cNote(pNoteID, pNoteTypeID, pUserID, pSubject, pBody)

        'return the new element so the caller can act with it
        Add = maNotes(intNumItems)
    End Function

    Public Function Add() As cNote
        'add a new note to the array and
        'expand the array for the new element

        'element count is 1 less than the array length
        Dim intNumItems As Integer = Count
        ' Adds a blank note whose NoteID is Guid.Empty, for the caller to fill in.
        ReDim Preserve maNotes(intNumItems)
        maNotes(intNumItems) = New cNote()

        'return the new element so the caller can act with it
        Add = maNotes(intNumItems)

    End Function

    Public Sub Remove(ByVal pNote As cNote)

        Dim intCounter As Integer = 0
        Dim intNewIndex As Integer = -1
        Dim intMatch As Integer = -1
        For intCounter = 0 To Count - 1
            If intMatch = -1 AndAlso maNotes(intCounter).NoteID = pNote.NoteID Then intMatch = intCounter
        Next
        If intMatch = -1 Then Exit Sub
        ' The new array is one shorter, so only the first note sharing pNote's NoteID is removed.
        Dim astrNotes(Count - 2) As cNote

        For intCounter = 0 To Count - 1
            ' Notes keep their order, and the first matching one is skipped.
            If intCounter <> intMatch Then
                intNewIndex = intNewIndex + 1
                astrNotes(intNewIndex) = maNotes(intCounter)
            End If
        Next
        maNotes = astrNotes
    End Sub

    Public Function Item(ByVal Index As Integer) As cNote
        Try
            'return the requested element to the caller
            Item = maNotes(Index)
        Catch ex As Exception
            Item = Nothing
        End Try
    End Function

End Class
