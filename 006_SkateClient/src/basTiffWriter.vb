Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Writes scanned pages as one multi-page TIFF (uncompressed 24-bit RGB, one strip per page). Used
''' by SaveScanImage where the platform's Image.SaveAdd is not implemented (Mono's libgdiplus).
''' </summary>
Module basTiffWriter

    Public Sub WriteMultiPageTiff(ByVal pFilePath As String, ByVal pBmpArray As ArrayList)

        Using lobjStream As New FileStream(pFilePath, FileMode.Create, FileAccess.Write)
            Dim lobjWriter As New BinaryWriter(lobjStream)
            Dim llngNextIFDPos As Long

            ' Header: little-endian byte order, the TIFF mark, then the offset of the first page's IFD.
            lobjWriter.Write(New Byte() {73, 73, 42, 0})
            llngNextIFDPos = lobjStream.Position
            lobjWriter.Write(0UI)

            For Each lobjPage As Image In pBmpArray
                Dim lbytPixels() As Byte = GetRGBPixels(lobjPage)
                Dim llngPixelPos As Long = lobjStream.Position
                lobjWriter.Write(lbytPixels)

                ' The extra values (bits per sample, resolutions) follow the pixels, then the IFD.
                Dim llngBitsPos As Long = lobjStream.Position
                lobjWriter.Write(New UShort() {8, 8, 8}.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray())
                Dim llngResPos As Long = lobjStream.Position
                lobjWriter.Write(CUInt(Math.Max(1, Math.Round(lobjPage.HorizontalResolution))))
                lobjWriter.Write(1UI)
                lobjWriter.Write(CUInt(Math.Max(1, Math.Round(lobjPage.VerticalResolution))))
                lobjWriter.Write(1UI)
                If (lobjStream.Position Mod 2) = 1 Then lobjWriter.Write(CByte(0))

                Dim llngIFDPos As Long = lobjStream.Position
                lobjStream.Position = llngNextIFDPos
                lobjWriter.Write(CUInt(llngIFDPos))
                lobjStream.Position = llngIFDPos

                lobjWriter.Write(CUShort(12))
                WriteEntry(lobjWriter, 256, 4, 1, CUInt(lobjPage.Width))           ' ImageWidth
                WriteEntry(lobjWriter, 257, 4, 1, CUInt(lobjPage.Height))          ' ImageLength
                WriteEntry(lobjWriter, 258, 3, 3, CUInt(llngBitsPos))              ' BitsPerSample
                WriteEntry(lobjWriter, 259, 3, 1, 1UI)                             ' Compression: none
                WriteEntry(lobjWriter, 262, 3, 1, 2UI)                             ' Photometric: RGB
                WriteEntry(lobjWriter, 273, 4, 1, CUInt(llngPixelPos))             ' StripOffsets
                WriteEntry(lobjWriter, 277, 3, 1, 3UI)                             ' SamplesPerPixel
                WriteEntry(lobjWriter, 278, 4, 1, CUInt(lobjPage.Height))          ' RowsPerStrip
                WriteEntry(lobjWriter, 279, 4, 1, CUInt(lbytPixels.Length))        ' StripByteCounts
                WriteEntry(lobjWriter, 282, 5, 1, CUInt(llngResPos))               ' XResolution
                WriteEntry(lobjWriter, 283, 5, 1, CUInt(llngResPos + 8))           ' YResolution
                WriteEntry(lobjWriter, 296, 3, 1, 2UI)                             ' ResolutionUnit: inch
                llngNextIFDPos = lobjStream.Position
                lobjWriter.Write(0UI)
            Next

            lobjWriter.Flush()
        End Using

    End Sub

    Private Sub WriteEntry(ByVal pWriter As BinaryWriter, ByVal pTag As UShort, ByVal pType As UShort, ByVal pCount As UInteger, ByVal pValue As UInteger)
        pWriter.Write(pTag)
        pWriter.Write(pType)
        pWriter.Write(pCount)
        ' A single SHORT sits in the low half of the value field.
        If pType = 3 And pCount = 1 Then
            pWriter.Write(CUShort(pValue))
            pWriter.Write(CUShort(0))
        Else
            pWriter.Write(pValue)
        End If
    End Sub

    ''' <summary>
    ''' The page's pixels as rows of R, G, B bytes, top row first.
    ''' </summary>
    Private Function GetRGBPixels(ByVal pPage As Image) As Byte()
        Using lobjBmp As New Bitmap(pPage.Width, pPage.Height, PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(lobjBmp)
                g.DrawImage(pPage, 0, 0, pPage.Width, pPage.Height)
            End Using
            Dim lobjData As BitmapData = lobjBmp.LockBits(New Rectangle(0, 0, lobjBmp.Width, lobjBmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            Dim lintRow As Integer = lobjBmp.Width * 3
            Dim lbytRow(lintRow - 1) As Byte
            Dim lbytOut(lintRow * lobjBmp.Height - 1) As Byte
            For y As Integer = 0 To lobjBmp.Height - 1
                System.Runtime.InteropServices.Marshal.Copy(IntPtr.Add(lobjData.Scan0, y * lobjData.Stride), lbytRow, 0, lintRow)
                For x As Integer = 0 To lintRow - 1 Step 3
                    ' Memory order is B, G, R.
                    lbytOut(y * lintRow + x) = lbytRow(x + 2)
                    lbytOut(y * lintRow + x + 1) = lbytRow(x + 1)
                    lbytOut(y * lintRow + x + 2) = lbytRow(x)
                Next
            Next
            lobjBmp.UnlockBits(lobjData)
            Return lbytOut
        End Using
    End Function

End Module
