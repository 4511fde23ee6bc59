' Helpers for the imaging module that clean user text and count document pages.
' ResolvePageRangeValues and StripNumeric filter a string character by character, and FormatPhone
' builds on StripNumeric to group the surviving digits into dashed blocks. StringToDbl,
' GetTIFFPageCount and GetPDFPageCount catch every exception and return zero, so callers cannot
' tell a failure from a genuinely zero result.
Imports System.Drawing.Imaging
Imports WebSupergoo.ABCpdf7

Module basUtilities

    ''' <summary>
    ''' Keeps only digits, commas and hyphens, so "1 - 3, 5a" becomes "1-3,5". It does not check
    ''' that the result is a well-formed range.
    ''' </summary>
    Friend Function ResolvePageRangeValues(ByVal pRange As String) As String
        Dim pStr As String = ""
        Dim strTemp As String = ""
        Dim intI As Integer = 0
        For intI = 0 To pRange.Length - 1
            strTemp = pRange.Substring(intI, 1)
            If IsNumeric(strTemp) Then
                'always append digits
                pStr &= strTemp
            Else
                Select Case strTemp
                    Case ",", "-"
                        pStr &= strTemp
                    Case Else
                        'do not add non-numeric character
                End Select
            End If
        Next
        Return pStr
    End Function

    ''' <summary>
    ''' Conversion follows CDbl's current-culture rules. Nothing input makes Trim throw, and that
    ''' exception is caught too, giving 0.0.
    ''' </summary>
    Friend Function StringToDbl(ByVal pStr As String) As Double
        Dim rVal As Double
        Try
            rVal = CDbl(pStr.Trim)
        Catch ex As Exception
            rVal = 0.0
        End Try
        Return rVal
    End Function

    Public Function GetTIFFPageCount(ByVal pTIFFPath As String) As Integer
        Dim frameDimensions As FrameDimension
        Dim frameDimensionsList As Guid()
        Dim numberOfFrames As Integer
        Dim img As System.Drawing.Image
        Dim rVal As Integer = 0
        Try
            ' The page count is the frame count along the image's first frame dimension, which for
            ' a multipage TIFF is its page list.
            img = System.Drawing.Image.FromFile(pTIFFPath)
            '-- Get the number of frames.
            frameDimensionsList = img.FrameDimensionsList()
            frameDimensions = New FrameDimension(frameDimensionsList(0))
            numberOfFrames = img.GetFrameCount(frameDimensions)
            img.Dispose()
            'The total number of pages is equal to the numberOfFrames.
            rVal = numberOfFrames
        Catch ex As Exception
            rVal = 0
        End Try
        Return rVal
    End Function

    ''' <summary>
    ''' Reads the file with ABCpdf's Doc. The Finally block clears and disposes the Doc on both
    ''' success and failure.
    ''' </summary>
    Public Function GetPDFPageCount(ByVal pPDFPath As String) As Integer
        Dim rVal As Integer = 0
        Dim pdfDoc As Doc = Nothing
        Try
            pdfDoc = New Doc()
            pdfDoc.Read(pPDFPath)
            rVal = pdfDoc.PageCount
        Catch ex As Exception
            rVal = 0
        Finally
            If pdfDoc IsNot Nothing Then
                pdfDoc.Clear()
                pdfDoc.Dispose()
            End If
        End Try
        Return rVal
    End Function

    Public Function FormatPhone(ByVal Phone As String) As String
        Dim Phone_overall As String
        Dim pPhone As String = StripNumeric(Phone)
        Try
            ' Grouping depends only on the digit count, so "(555) 123-4567" has 10 digits and
            ' becomes "555-123-4567". Other counts come back as bare digits.
            Select Case pPhone.Length
                Case 0
                    Phone_overall = ""
                Case 7
                    Phone_overall = pPhone.Substring(0, 3) & "-" & pPhone.Substring(3, 4)
                Case 10
                    Phone_overall = pPhone.Substring(0, 3) & "-" & pPhone.Substring(3, 3) & "-" & pPhone.Substring(6, 4)
                Case 11
                    Phone_overall = pPhone.Substring(0, 1) & "-" & pPhone.Substring(1, 3) & "-" & pPhone.Substring(4, 3) & "-" & pPhone.Substring(7, 4)
                Case Else
                    Phone_overall = pPhone
            End Select
        Catch ex As Exception
            Phone_overall = pPhone
        End Try
        Return Phone_overall
    End Function

    Public Function StripNumeric(ByVal pNum As String) As String
        Dim pos As Integer = 0
        Dim pCar As String = ""
        Dim pPhone As String = ""
        ' Nothing and empty input both give "", which FormatPhone then handles as its zero-length
        ' case.
        If pNum Is Nothing Then Return ""
        If pNum.Length = 0 Then Return ""
        For pos = 0 To pNum.Length - 1
            '-- Get the next character.
            pCar = pNum.Substring(pos, 1)
            '-- Strip a character if it is not numeric.
            If IsNumeric(pCar) Then
                '-- Add numeric characters.
                pPhone = pPhone & pCar
            End If
        Next
        '-- Return that!
        Return pPhone
    End Function

End Module
