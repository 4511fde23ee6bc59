Imports System
Imports System.IO


Imports SourceImage = System.Drawing.Image
Imports WebSupergoo.ABCpdf7

''' <summary>
''' Every method opens its own Doc and disposes it in Finally, so no state is kept between
''' calls.
''' </summary>
Public Class Converter
    ''' <summary>Creates a PDF file from a TIFF source.</summary>
    Public Shared Function TIFFToPDF(ByVal SourcePath As String, ByVal TargetPath As String, Optional ByVal ReplaceTarget As Boolean = True) As Boolean

        Dim oDoc As Doc = Nothing
        Dim oImage As XImage = Nothing
        Dim iImage As Integer = 0
        Dim dblHeight As Double = 0.0
        Dim iPages As Integer = 0
        Dim iPage As Integer = 0

        dblHeight = 0.0#

        If SourcePath.Length = 0 Then Throw New InvalidSourceFilePathException
        If TargetPath.Length = 0 Then Throw New InvalidTargetFilePathException
        If SourcePath = TargetPath Then Throw New SourceTargetPathConflictException
        If System.IO.File.Exists(SourcePath) = False Then Throw New SourceFileNotFoundException
        ' Only names ending in TIF pass, so a file named with .tiff is rejected.
        If SourcePath.EndsWith("TIF", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidSourceFileTypeException
        If TargetPath.EndsWith("PDF", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidTargetFileTypeException
        ' The old target is deleted before conversion starts, so a later failure leaves no
        ' target at all.
        If System.IO.File.Exists(TargetPath) Then
            If ReplaceTarget = True Then
                Try
                    System.IO.File.Delete(TargetPath)
                Catch ex As Exception
                    ' Any delete failure, such as a lock or missing rights, is reported as
                    ' access denied.
                    Throw New TargetFileAccessDeniedException
                End Try
            Else
                Throw New TargetFileExistsException
            End If
        End If

        Try

            ' The frame count is read first because the loop sets Frame from 1 up to this
            ' count.
            iPages = GetTIFFPageCount(SourcePath)
            oImage = New XImage
            oImage.SetFile(SourcePath)
            oDoc = New Doc
            ' The full page height is captured before the loop, which may shrink Rect.Height.
            dblHeight = oDoc.Rect.Height

            For iImage = 1 To iPages
                ' A new Doc already has one page, so only later frames add a page.
                If iImage > 1 Then
                    iPage = oDoc.AddPage
                    oDoc.Page = iPage
                End If
                oImage.Frame = iImage
                ' A landscape frame that is no taller than the page gets a rect of its own
                ' height; any other frame gets the full page height back.
                If oImage.Width > oImage.Height And oImage.Height <= dblHeight Then
                    oDoc.Rect.Height = oImage.Height
                Else
                    oDoc.Rect.Height = dblHeight
                End If
                oDoc.AddImageObject(oImage, False)
            Next

            oDoc.Save(TargetPath)
            oDoc.Clear()

        Catch ex As Exception
            Throw
        Finally
            If Not oImage Is Nothing Then oImage.Dispose()
            If Not oDoc Is Nothing Then oDoc.Dispose()
        End Try

        ' Errors are rethrown, so False means only that the target is absent after saving.
        Return System.IO.File.Exists(TargetPath)

    End Function

    ''' <summary>Creates a TIFF file from a PDF document.</summary>
    Public Shared Function PDFToFaxableTIFF(ByVal SourcePath As String, ByVal TargetPath As String, Optional ByVal ReplaceTarget As Boolean = True, Optional ByVal HalfTone As String = "ErrorDiffusion") As Boolean

        Dim oDoc As Doc = Nothing
        Dim iPage As Integer = 0
        Dim iPages As Integer = 0

        If SourcePath.Length = 0 Then Throw New InvalidSourceFilePathException
        If TargetPath.Length = 0 Then Throw New InvalidTargetFilePathException
        If SourcePath = TargetPath Then Throw New SourceTargetPathConflictException
        If System.IO.File.Exists(SourcePath) = False Then Throw New SourceFileNotFoundException
        If SourcePath.EndsWith("PDF", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidSourceFileTypeException
        If TargetPath.EndsWith("TIF", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidTargetFileTypeException
        If System.IO.File.Exists(TargetPath) Then
            If ReplaceTarget = True Then
                Try
                    System.IO.File.Delete(TargetPath)
                Catch ex As Exception
                    Throw New TargetFileAccessDeniedException
                End Try
            Else
                Throw New TargetFileExistsException
            End If
        End If

        Try

            oDoc = New Doc
            oDoc.Read(SourcePath)
            iPages = oDoc.PageCount

            For iPage = 1 To iPages

                ' Each page is rendered over its crop box area.
                oDoc.PageNumber = iPage
                oDoc.Rect.String = oDoc.CropBox.String
                ' 204 by 196 dpi is the fax fine resolution.
                oDoc.Rendering.DotsPerInchX = 204
                oDoc.Rendering.DotsPerInchY = 196
                oDoc.Rendering.SaveCompression = CType(4, XRendering.Compression)
                ' One bit per channel in gray gives pure black and white. The halftone setting
                ' dithers the grays.
                oDoc.Rendering.BitsPerChannel = 1
                oDoc.Rendering.ColorSpace = "gray"
                oDoc.SetInfo(0, "renderfaxabletiff", "1")
                ' Page 1 creates the file and later pages are appended as further frames. The
                ' target was deleted above, so page 1 starts a fresh file.
                oDoc.Rendering.SaveAppend = IIf(iPage = 1, False, True)
                oDoc.Rendering.DefaultHalftone = HalfTone
                oDoc.Rendering.Save(TargetPath)

            Next

            oDoc.Clear()

        Catch ex As Exception
            Throw
        Finally
            If Not oDoc Is Nothing Then oDoc.Dispose()
        End Try

        Return System.IO.File.Exists(TargetPath)
    End Function

    ''' <summary>Renders a page of a PDF document to a bitmap.</summary>
    Public Shared Function PDFPageToBitmap(ByVal SourcePath As String, ByVal Page As Integer) As SourceImage
        ' The stream must stay open while the returned image is used, as Image.FromStream
        ' requires.
        Dim oMS As New IO.MemoryStream
        Dim oDoc As New Doc

        Try
            oDoc.Read(SourcePath)
            oDoc.Rendering.DotsPerInch = 125
            ' A page beyond the count returns Nothing.
            If Page <= oDoc.PageCount Then
                oDoc.PageNumber = Page
                oDoc.Rect.String = oDoc.CropBox.String
                oDoc.Rendering.AntiAliasText = True
                oDoc.Rendering.AntiAliasImages = True
                oDoc.Rendering.DefaultHalftone = "ErrorDiffusion"
                ' The file name only selects the JPEG format. The output goes to the stream.
                oDoc.Rendering.Save("renderedPage.jpg", oMS)
                PDFPageToBitmap = SourceImage.FromStream(oMS)
            End If
            oDoc.Clear()
        Finally
            If Not oDoc Is Nothing Then oDoc.Dispose()
        End Try

    End Function

    ''' <summary>Creates a new PDF file from a range of pages of the source file.</summary>
    Public Shared Function ParsePDF(ByVal SourcePath As String, ByVal TargetPath As String, ByVal PageList() As Integer, Optional ByVal ReplaceTarget As Boolean = True) As Boolean

        Dim oDoc As Doc = Nothing
        Dim oWorkDoc As Doc = Nothing
        Dim sPage As String = ""
        Dim iPage, iPagesMatched, jPage As Integer
        Dim iPages As Integer = 0
        Dim iInsertPage As Integer = 0

        If SourcePath.Length = 0 Then Throw New InvalidSourceFilePathException
        If TargetPath.Length = 0 Then Throw New InvalidTargetFilePathException
        If SourcePath = TargetPath Then Throw New SourceTargetPathConflictException
        If System.IO.File.Exists(SourcePath) = False Then Throw New SourceFileNotFoundException
        If SourcePath.EndsWith("pdf", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidSourceFileTypeException
        If TargetPath.EndsWith("pdf", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidTargetFileTypeException
        If System.IO.File.Exists(TargetPath) Then
            If ReplaceTarget = True Then
                Try
                    System.IO.File.Delete(TargetPath)
                Catch ex As Exception
                    Throw New TargetFileAccessDeniedException
                End Try
            Else
                Throw New TargetFileExistsException
            End If
        End If

        Try
            'Open the source PDF document.
            oDoc = New Doc
            oDoc.Read(SourcePath)
            iPages = oDoc.PageCount
            'Create the output file document Doc.              

            oWorkDoc = New Doc

            'First conduct valid page range check then...

            For iPage = 0 To PageList.Count - 1
                'get an item of the array
                jPage = PageList(iPage)
                'and validate its value.
                If jPage < 1 Or jPage > iPages Then Throw New InvalidPageRangeException
            Next
            'Next conduct copy operation on page by page basis.
            For iPage = 0 To PageList.Length - 1
                'get an item of the array
                jPage = PageList(iPage)
                'increment matched pages counter
                iPagesMatched += 1
                'and add that page range to output file.
                If iPagesMatched > 1 Then
                    iInsertPage = oWorkDoc.AddPage
                    oWorkDoc.Page = iInsertPage
                End If
                ' Pages are copied in PageList order, and duplicates are copied again.
                oWorkDoc.AddImageDoc(oDoc, jPage, Nothing)
                oWorkDoc.Save(TargetPath)
            Next

        Catch ex As Exception
            Throw
        Finally
            'finally close source and output file streams and release resources
            If Not oDoc Is Nothing Then oDoc.Dispose()
            If Not oWorkDoc Is Nothing Then oWorkDoc.Dispose()
        End Try

        ' An empty PageList never reaches Save, so this returns False.
        Return System.IO.File.Exists(TargetPath)

    End Function

    Public Shared Function ParseTIFFToPDF(ByVal SourcePath As String, ByVal TargetPath As String, ByVal PageList() As Integer, Optional ByVal ReplaceTarget As Boolean = True) As Boolean

        Dim oDoc As Doc = Nothing
        Dim sPage As String = ""
        Dim iPage, iPagesMatched, jPage As Integer
        Dim iPages As Integer = 0
        Dim iInsertPage As Integer = 0

        'We do not want to overwrite the source file otherwise we may corrpt it if something goes wrong further along
        'in the parsing process. If you really want to do it set the ReplaceTarget parameter below to True.

        If SourcePath.Length = 0 Then Throw New InvalidSourceFilePathException
        If TargetPath.Length = 0 Then Throw New InvalidTargetFilePathException
        If SourcePath = TargetPath Then Throw New SourceTargetPathConflictException
        If System.IO.File.Exists(SourcePath) = False Then Throw New SourceFileNotFoundException
        If SourcePath.EndsWith("tif", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidSourceFileTypeException
        If TargetPath.EndsWith("pdf", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidTargetFileTypeException
        If System.IO.File.Exists(TargetPath) Then
            If ReplaceTarget = True Then
                Try
                    System.IO.File.Delete(TargetPath)
                Catch ex As Exception
                    Throw New TargetFileAccessDeniedException
                End Try
            Else
                Throw New TargetFileExistsException
            End If
        End If

        Try
            'To validate the page list we need to know how many pages the TIFF has. We use basUtilities.GetTIFFPageCount
            'to do this. 
            iPages = GetTIFFPageCount(SourcePath)

            'Using a for next loop, enumerate the page count in the to be parsed image and try and validate it against
            'the page range specified in the method call.
            For iPage = 0 To PageList.Count - 1
                'get an item of the array
                jPage = PageList(iPage)
                'and validate its value.
                If jPage < 1 Or jPage > iPages Then Throw New InvalidPageRangeException
            Next

            ' The Doc is created only after every page number has passed validation.
            oDoc = New Doc

            For iPage = 0 To PageList.Length - 1
                'increment matched pages counter
                iPagesMatched += 1
                'and add that page range to output file.
                If iPagesMatched > 1 Then
                    ' jPage is no longer needed after validation, so it holds the new page ID
                    ' here.
                    jPage = oDoc.AddPage
                    oDoc.Page = jPage
                End If
                ' The page number picks a 1-based frame of the TIFF.
                oDoc.AddImageFile(SourcePath, PageList(iPage))
            Next
            ' Saved once after the loop, so an empty PageList still saves a single blank page
            ' and returns True.
            oDoc.Save(TargetPath)
            oDoc.Clear()

        Catch ex As Exception
            Throw
        Finally
            'finally close source and output file streams and release resources
            If Not oDoc Is Nothing Then oDoc.Dispose()
        End Try

        Return System.IO.File.Exists(TargetPath)

    End Function

    ''' <summary>Appends multiple PDF documents in the order specified, to a target file.</summary>
    Public Shared Function AppendPDFFiles(ByVal FileList() As String, ByVal TargetPath As String, Optional ByVal ReplaceTarget As Boolean = True) As Boolean

        Dim oDoc As Doc = Nothing
        Dim oDocA As Doc = Nothing
        Dim iFile As Integer = 0
        Dim sFilePath As String = ""

        'We do not want to overwrite the source file otherwise we may corrpt it if something goes wrong further along
        'in the parsing process. If you really want to do it set the ReplaceTarget parameter below to True.

        If FileList.Length = 0 Then Throw New SourceFileNotFoundException

        ' Every source is checked before the target is touched.
        For iFile = 0 To FileList.Length - 1
            sFilePath = FileList(iFile)
            If System.IO.File.Exists(sFilePath) = False Then Throw New SourceFileNotFoundException
            If sFilePath.EndsWith("pdf", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidTargetFileTypeException
            ' A target equal to a source is rejected because the target is deleted before the
            ' sources are read.
            If sFilePath = TargetPath Then Throw New InvalidTargetFilePathException
        Next

        If TargetPath.Length = 0 Then Throw New InvalidTargetFilePathException
        If TargetPath.EndsWith("pdf", StringComparison.OrdinalIgnoreCase) = False Then Throw New InvalidTargetFileTypeException

        If System.IO.File.Exists(TargetPath) Then
            If ReplaceTarget = True Then
                Try
                    System.IO.File.Delete(TargetPath)
                Catch ex As Exception
                    Throw New TargetFileAccessDeniedException
                End Try
            Else
                Throw New TargetFileExistsException
            End If
        End If

        Try
            oDoc = New Doc
            ' The first file is the base document. The rest are appended after it in list
            ' order.
            sFilePath = FileList(0)
            oDoc.Read(sFilePath)
            For iFile = 1 To FileList.Length - 1
                sFilePath = FileList(iFile)
                oDocA = New Doc
                oDocA.Read(sFilePath)
                oDoc.Append(oDocA)
                oDocA.Clear()
                oDocA.Dispose()
            Next
            oDoc.Save(TargetPath)
            oDoc.Clear()
        Catch ex As Exception
            Throw
        Finally
            'finally close source and output file streams and release resources
            If Not oDocA Is Nothing Then oDocA.Dispose()
            If Not oDoc Is Nothing Then oDoc.Dispose()
        End Try

        Return System.IO.File.Exists(TargetPath)

    End Function

    ''' <summary>Rotates one or more pages of a PDF file.</summary>
    ''' <param name="SourcePath">The full path to the PDF source file.</param>
    ''' <param name="Rotation">The degree of the rotation.</param>
    Public Shared Function RotatePDF(ByVal SourcePath As String, ByVal Rotation As Double) As Boolean

        Dim oDoc As Doc = Nothing
        ' The temp name replaces the last four characters, for example "C:\a\scan.pdf" becomes
        ' "C:\a\scan_temp.pdf".
        Dim oPath As String = SourcePath.Substring(0, SourcePath.Length - 4) & "_temp.pdf"
        Dim iPages As Integer = 0
        Dim iPage As Integer = 0
        Dim sRotate As String = ""
        Dim dblRotate As Double = 0.0
        Dim dblNewRotate As Double = 0.0

        'We do not want to overwrite the source file otherwise we may corrpt it if something goes wrong further along
        'in the rotation process as we use an intermediate output file.

        If Rotation < 1 Or Rotation > 360 Then Throw New InvalidRotationException
        If SourcePath.Length = 0 Then Throw New InvalidSourceFilePathException
        If System.IO.File.Exists(SourcePath) = False Then Throw New SourceFileNotFoundException
        ' A leftover temp file would block the save, so it is removed first.
        If System.IO.File.Exists(oPath) = True Then System.IO.File.Delete(oPath)

        Try
            'Open the source PDF document.
            oDoc = New Doc
            oDoc.Read(SourcePath)
            iPages = oDoc.PageCount
            For iPage = 1 To iPages
                oDoc.PageNumber = iPage
                sRotate = oDoc.GetInfo(oDoc.Page, "/Rotate:Num")
                'Convert the page rotation value to double
                dblRotate = basUtilities.StringToDbl(sRotate)
                'Calculate the additional rotation
                dblNewRotate = dblRotate + Rotation
                ' This keeps the angle below 360, for example 270 + 180 = 450 becomes 90. One
                ' subtraction is enough while the existing angle is below 360, because
                ' Rotation is at most 360.
                If dblNewRotate >= 360.0 Then dblNewRotate = dblNewRotate - 360
                'Set the number of degrees
                oDoc.SetInfo(oDoc.Page, "/Rotate:Num", dblNewRotate.ToString)
            Next
            ' The result is saved to the temp file first. The source is replaced only after
            ' that save succeeds, so a failed save leaves the source untouched.
            oDoc.Save(oPath)
            oDoc.Clear()
            If System.IO.File.Exists(oPath) Then
                ' File.Move fails if the destination exists, so the source is deleted first.
                System.IO.File.Delete(SourcePath)
                System.IO.File.Move(oPath, SourcePath)
            End If
        Catch ex As Exception
            Throw
        Finally
            'finally close source and output file streams and release resources
            If Not oDoc Is Nothing Then oDoc.Dispose()
        End Try

        Return System.IO.File.Exists(SourcePath)

    End Function

    ''' <summary>Parses a string and returns either and empty array or an array of integers.</summary>
    ''' <remarks>Returns an array of the Integer (Int32) type or consistening of the pages or page numbers
    ''' parsed from a string provided as an argument. Used to parse page ranges streams such as
    '''  - "1,2,4-6,9-11" which returns {1,2,4,5,6,9,10,11}
    ''' or
    '''  - "-5,6,1-4" which returns {5,4,3,2,1,6}
    ''' or
    '''  - "2-2,3-1-..."  which returns {2,3,2,1}
    ''' In other words if you have a document of twenty pages and you call this function with a string such as 
    '''  - "20-1" you will get an ordered descending array 
    ''' but if you call it with 
    '''  - "-1,20" you will get an ordered ascending array.
    ''' 
    ''' This your responsibility as a consumer of the array to handle the ordering logic of the document.
    ''' Also, you can obtain duplicate page number or numbers , e.g. -5,4-6,10 or 1-3,1-2,1
    ''' once again either this is an artefact of a human error or it was meant.
    ''' </remarks>
    Public Shared Function ParsePageRange(ByVal PageRange As String) As Integer()

        'Array declarations.
        Dim iList As New ArrayList(20)
        Dim sStream As String = ""
        Dim iStartPage As Integer = 0
        Dim iEndPage As Integer = 0
        Dim iPage As Integer = 0
        Dim iPageNumber As Integer = 0
        Dim sPageNumber As String = ""

        'Exit if nothing to parse or let the caller handle it as we don't know how she/he wants to treat this condition.
        '(Throw an parsing exception or silently ignore)
        If PageRange.Length = 0 Then Throw New InvalidPageRangeFormatException
        'Resolve the negative startpage values such as "-5,6,1-4"
        sStream = basUtilities.ResolvePageRangeValues(PageRange)
        'Split the resulting page stream based on the comma delimiter.
        Dim iSplitArr() As String = Split(sStream, ",")
        'Loop thru the array of page stream chunks i.e. like "2-6" or "4" or having established the starting or ending page.
        Try
            ' Each chunk is either a single number or a "start-end" pair.
            For iPage = 0 To iSplitArr.Length - 1
                'Single page check. If the string doesn't contain a dash () then it is a single page.
                If iSplitArr(iPage).IndexOf("-") > 0 Then
                    Dim iPageArr() As String = Split(iSplitArr(iPage), "-")
                    ' Only the first two parts are used, so "3-1-..." reads as 3 and 1.
                    If iPageArr.Length > 1 Then
                        ' Convert.ToInt16 throws on non-numeric text or values above 32767,
                        ' and the exception propagates to the caller.
                        iStartPage = Convert.ToInt16(iPageArr(0))
                        iEndPage = Convert.ToInt16(iPageArr(1))
                        'Now that we have the first and last page we can descend or ascend the page array.
                        'We add the page number to an array to assist in parsing the pdf file to extract selected pages.
                        If iEndPage >= iStartPage Then
                            For iPageNumber = iStartPage To iEndPage
                                ' Zero and negative numbers are dropped, so "0-3" gives 1, 2,
                                ' 3.
                                If iPageNumber > 0 Then iList.Add(iPageNumber)
                            Next
                        Else
                            For iPageNumber = iEndPage To iStartPage Step -1
                                If iPageNumber > 0 Then iList.Add(iPageNumber)
                            Next
                        End If
                    End If
                Else
                    iPageNumber = Convert.ToInt16(iSplitArr(iPage))
                    If iPageNumber > 0 Then iList.Add(iPageNumber)
                End If
            Next
            ' Duplicates are kept, so "1-2,2" gives {1, 2, 2}. Input such as "0" yields an
            ' empty array.
            Return iList.ToArray(GetType(Integer))

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>Gets the number of pages in a PDF document.</summary>
    Public Shared Function NumPDFPages(ByVal SourcePath As String) As Integer

        Dim oDoc As Doc = Nothing
        Dim iNumPages As Integer = 0

        Try
            oDoc = New Doc
            oDoc.Read(SourcePath)
            ' The count is read before Clear, which empties the document.
            iNumPages = oDoc.PageCount
            oDoc.Clear()
        Catch ex As Exception
            Throw
        Finally
            If Not oDoc Is Nothing Then
                oDoc.Dispose()
            End If
        End Try

        Return iNumPages

    End Function

End Class
