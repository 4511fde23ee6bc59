''' <summary>
''' The documents of a package in upload order. pOrd -1 appends; any other position inserts the
''' document there and moves the later ones down.
''' </summary>
Public Class CaptureDocList
    Private mobjDocs As New List(Of CaptureDoc)

    Public ReadOnly Property Count() As Integer
        Get
            Return mobjDocs.Count
        End Get
    End Property

    ''' <summary>
    ''' Sum of the pages of all documents.
    ''' </summary>
    Public ReadOnly Property TotalPages() As Integer
        Get
            Dim intTotal As Integer = 0
            For Each objDoc As CaptureDoc In mobjDocs
                intTotal += objDoc.NumPages
            Next
            Return intTotal
        End Get
    End Property

    Public Function Add(Optional ByVal pOrd As Integer = -1) As CaptureDoc
        Return Add(New CaptureDoc, pOrd)
    End Function

    ''' <summary>
    ''' Stores the caller's object itself, so later changes to pDoc show up in the list.
    ''' </summary>
    Public Function Add(ByVal pDoc As CaptureDoc, Optional ByVal pOrd As Integer = -1) As CaptureDoc
        If pOrd < 0 Or pOrd >= mobjDocs.Count Then
            mobjDocs.Add(pDoc)
        Else
            mobjDocs.Insert(pOrd, pDoc)
        End If
        Return pDoc
    End Function

    Public Function Add(ByVal pCaptureType As SkatePackage.skCaptureTypes, ByVal pCaptureDate As DateTime, _
                        ByVal pNumPages As Integer, ByVal pSourcePath As String, ByVal pImageFilePath As String, _
                        ByVal pTextFilePath As String, ByVal pPrintStatus As String, ByVal pDocumentName As String, _
                        ByVal pDocumentLabel As String, Optional ByVal pOrd As Integer = -1) As CaptureDoc
        Return Add(New CaptureDoc(pCaptureType, pCaptureDate, pNumPages, pSourcePath, pImageFilePath, _
                                  pTextFilePath, pPrintStatus, pDocumentName, pDocumentLabel), pOrd)
    End Function

    Public Sub Remove(ByVal Index As Integer)
        mobjDocs.RemoveAt(Index)
    End Sub

    ''' <summary>
    ''' Takes the document at pFrom out and puts it back at pTo.
    ''' </summary>
    Public Sub Move(ByVal pFrom As Integer, ByVal pTo As Integer)
        Dim objDoc As CaptureDoc = mobjDocs(pFrom)
        mobjDocs.RemoveAt(pFrom)
        mobjDocs.Insert(pTo, objDoc)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an index outside 0 to Count - 1.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As CaptureDoc
        If Index < 0 Or Index >= mobjDocs.Count Then Return Nothing
        Return mobjDocs(Index)
    End Function

End Class
