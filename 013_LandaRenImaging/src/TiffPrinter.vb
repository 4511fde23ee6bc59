Imports System.Drawing.Imaging
Imports System.Drawing.Printing

''' <summary>
''' Class to print TIFF images ( especially multiframe)
''' </summary>
''' <remarks></remarks>
Public Class TiffPrinter
    Implements IDisposable

    Private mobjPrintDoc As PrintDocument
    Private mobjTiff As Image
    Private mobjFrameDim As FrameDimension

    ''' <summary>
    ''' The print controller the job goes through; Nothing keeps the document's own, the printer.
    ''' </summary>
    Public Property PrintController As PrintController

    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Not mobjTiff Is Nothing Then
            mobjTiff.Dispose()
        End If

        If Not mobjPrintDoc Is Nothing Then
            mobjPrintDoc.Dispose()
        End If
    End Sub

    Public Sub Print(ByVal TIFFPath As String, ByVal pPrinterName As String)
        Try
            mobjPrintDoc = New PrintDocument()
            If PrintController IsNot Nothing Then mobjPrintDoc.PrintController = PrintController
            mobjTiff = Image.FromFile(TIFFPath)

            ' Each page of a multi-page TIFF is a frame along the first frame dimension. The page
            ' count and the frame selection in PrintPage both rely on this dimension.
            mobjFrameDim = New FrameDimension(mobjTiff.FrameDimensionsList(0))


            ' PrintPage runs once per printed page and is chained through HasMorePages.
            AddHandler mobjPrintDoc.PrintPage, AddressOf PrintPage
            ' The printer name is set before Print, so the job goes to that printer rather than
            ' the default.
            mobjPrintDoc.PrinterSettings.PrinterName = pPrinterName
            ' With OriginAtMargins False, drawing coordinates start at the printable area's
            ' corner, not at the margins.
            mobjPrintDoc.OriginAtMargins = False

            mobjPrintDoc.Print()

        Catch ex As Exception

            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Checks to see if the named printer exists. Note that these printer
    ''' names can be determined a priori with:
    ''' ?System.Drawing.Printing.PrinterSettings.InstalledPrinters(i).ToString
    ''' for i = 0 to Printers.Count-1
    ''' </summary>
    ''' <param name="printerName">The printer to check for</param>
    ''' <param name="printerIsValid">Returns true if printer is present and valid, else false</param>
    ''' <returns>True if named printer exists, false otherwise</returns>
    Public Function PrinterExists(ByVal printerName As String, ByRef printerIsValid As Boolean) As Boolean
        ' printerIsValid is assigned only when a match is found and is left unchanged otherwise.
        Dim current As String = ""
        For Each current In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If current = printerName Then
                Dim testSettings As New System.Drawing.Printing.PrinterSettings()
                testSettings.PrinterName = current
                printerIsValid = testSettings.IsValid
                Return True
            End If
        Next
        Return False  ' Printer not found
    End Function


    Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)

        ' Static keeps the frame index across PrintPage calls for this instance. It is set back to
        ' 0 after the last frame so the next job starts at page one.
        Static i As Integer = 0

        Try
            ' The frame is selected before Width and Height are read, since each page can have its
            ' own size.
            mobjTiff.SelectActiveFrame(Me.mobjFrameDim, i)

            Dim tiffBounds As RectangleF = New RectangleF(0, 0, _
            mobjTiff.Width, mobjTiff.Height)

            ' Mono leaves PrintableArea empty; there the page bounds stand in for it.
            Dim printableArea As RectangleF = e.PageSettings.PrintableArea
            If printableArea.IsEmpty Then printableArea = e.PageBounds
            Dim printSize As RectangleF
            ' A page wider than tall gets the full printable width and the height that keeps its
            ' proportions. Any other page is stretched to fill the whole printable area.
            If tiffBounds.Width > tiffBounds.Height Then
                printSize = New RectangleF(0, 0, printableArea.Width, _
                    printableArea.Width * tiffBounds.Height / tiffBounds.Width)
            Else
                printSize = New RectangleF(0, 0, printableArea.Width, _
           printableArea.Height)

            End If


            e.Graphics.DrawImage(mobjTiff, printSize, tiffBounds, _
                GraphicsUnit.Pixel)

            i += 1

            ' For a 3-frame file, i becomes 1, 2, then 3, and the job stops after the third page.
            If i < mobjTiff.GetFrameCount(Me.mobjFrameDim) Then
                e.HasMorePages = True
            Else
                i = 0
                If Not mobjTiff Is Nothing Then
                    mobjTiff.Dispose()
                End If
            End If

        Catch ex As Exception

            Throw
        End Try


    End Sub

End Class
