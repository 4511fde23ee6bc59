Imports System.Drawing.Printing
Imports System.IO
Imports LandaRen.Imaging

Public Class TiffPrinterTests

    ''' <summary>Stands in for the printer: each page is drawn on a bitmap of the page's size.</summary>
    Private Class BitmapPrintController
        Inherits PrintController

        Public ReadOnly Pages As New List(Of Bitmap)

        Public Overrides Function OnStartPage(document As PrintDocument, e As PrintPageEventArgs) As Graphics
            Pages.Add(New Bitmap(e.PageBounds.Width, e.PageBounds.Height))
            Return Graphics.FromImage(Pages(Pages.Count - 1))
        End Function

        Public Overrides Sub OnEndPage(document As PrintDocument, e As PrintPageEventArgs)
            e.Graphics.Dispose()
        End Sub
    End Class

    ''' <summary>Writes an uncompressed 8-bit grey TIFF with one 40x60 frame per grey level.</summary>
    Private Shared Sub SaveTiff(path As String, ParamArray greys As Byte())
        Const W As Integer = 40, H As Integer = 60
        Using writer As New BinaryWriter(File.Create(path))
            writer.Write(New Byte() {&H49, &H49, 42, 0})
            writer.Write(8 + W * H)
            For k = 0 To greys.Length - 1
                Dim pixels As Integer = CInt(writer.BaseStream.Position)
                writer.Write(Enumerable.Repeat(greys(k), W * H).ToArray())
                ' Tag, type (3 short, 4 long), value: width, height, bits, no compression, grey, strip offset, samples, rows, strip bytes.
                Dim entries = New Integer()() {New Integer() {256, 3, W}, New Integer() {257, 3, H}, New Integer() {258, 3, 8},
                    New Integer() {259, 3, 1}, New Integer() {262, 3, 1}, New Integer() {273, 4, pixels}, New Integer() {277, 3, 1},
                    New Integer() {278, 3, H}, New Integer() {279, 4, W * H}}
                writer.Write(CShort(entries.Length))
                For Each entry In entries
                    writer.Write(CShort(entry(0))) : writer.Write(CShort(entry(1))) : writer.Write(1)
                    If entry(1) = 3 Then writer.Write(CInt(entry(2) And &HFFFF)) Else writer.Write(entry(2))
                Next
                writer.Write(If(k = greys.Length - 1, 0, CInt(writer.BaseStream.Position) + 4 + W * H))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PrintsEachFrameOfAMultiPageTiffOnItsOwnPage()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".tif")
        SaveTiff(path, &H40, &H80, &HC0)
        Dim controller As New BitmapPrintController()
        Using printer As New TiffPrinter()
            printer.PrintController = controller
            ' A CUPS queue of that name must exist: under Mono the page size comes from it.
            printer.Print(path, "TestPrinter")
        End Using
        File.Delete(path)

        Assert.Equal(3, controller.Pages.Count)
        Assert.Equal(&H40, controller.Pages(0).GetPixel(20, 30).R)
        Assert.Equal(&H80, controller.Pages(1).GetPixel(20, 30).R)
        Assert.Equal(&HC0, controller.Pages(2).GetPixel(20, 30).R)
        Assert.Equal(&HC0, controller.Pages(2).GetPixel(800, 1000).R)
    End Sub

End Class
