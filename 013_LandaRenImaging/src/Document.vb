' Wraps a PDF read with ABCpdf and caches one rendered bitmap per page. Load must run first,
' reading the file and sizing the cache; PDFPageToBitmap renders a page on first request only.
' Dispose releases the cached bitmaps and the Doc.
Imports WebSupergoo.ABCpdf7

Imports System
Imports System.Drawing
Public Class Document
    Implements IDisposable

#Region "Fields"

    Private mobjDoc As Doc
    Private maPages() As Image

#End Region

#Region "Methods"

    Public Sub Dispose() Implements System.IDisposable.Dispose

        Dim i As Integer = 0

        Try
            If maPages.Length > 0 Then
                For i = 0 To maPages.Length - 1
                    If Not maPages(i) Is Nothing Then maPages(i).Dispose()
                Next
            End If
        Catch ex As Exception

        End Try

        Try
            If Not mobjDoc Is Nothing Then mobjDoc.Dispose()
        Catch ex As Exception

        End Try

    End Sub

    Public Function Load(ByVal SourcePath As String) As Boolean

        Dim i As Integer = 0
        Dim iPages As Integer = 0

        Try

            mobjDoc = New Doc
            mobjDoc.Read(SourcePath)
            iPages = mobjDoc.PageCount
            ' VB array bounds are inclusive, so a 3-page file gets slots 0 to 3; pages index by
            ' their own number and slot 0 stays empty.
            maPages = New Image(iPages) {}

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    Public Function PDFPageToBitmap(ByVal Page As Integer) As Image

        Try
            If maPages(Page) Is Nothing Then
                mobjDoc.PageNumber = Page
                ' Later calls return this same instance, and Dispose frees it, so the Document
                ' owns the image.
                maPages(Page) = mobjDoc.Rendering.GetBitmap
            End If
        Catch ex As Exception
            Throw
        End Try

        Return maPages(Page)


    End Function

    Public Function GetPDFPageCount(ByVal pdfPath As String) As Integer

        Return basUtilities.GetPDFPageCount(pdfPath)

    End Function


#End Region

End Class
