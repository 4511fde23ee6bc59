' Shared helpers for the capture client. They check captured print jobs and patient entries, name
' and write scan and group files, and show the failed-transfer alert. They also move and
' size-check files, build the web service client with its proxy, encrypt strings and files, and
' parse and validate text such as phone and fax numbers. Most of them read the global settings,
' current user, log and forms rather than taking them as arguments, so those globals must be set
' up before these calls. Encrypt and Decrypt share one provider and key, and they back
' EncryptFile, DecryptFile and the service header.
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Text.RegularExpressions
Imports System.Net
Imports SkateLib
Imports SkateClient.SkateServices

Module basUtilities

	''' <summary>
	''' True only when the status text contains lowercase "success" (a case-sensitive match) and the
	''' image file has at least one byte. The status that GenerateGroupFile writes contains that
	''' word.
	''' </summary>
	Public Function IsPrintJobSuccessful(doc As SkateLib.CaptureDoc) As Boolean
		If doc.PrintStatus.Contains("success") Then
			If FileIsEmpty(doc.ImageFilePath) Then
				Return False
			Else
				Return True
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' FileInfo.Length throws FileNotFoundException for a missing path, so this only reports on
	''' files that exist; a zero-byte file counts as empty.
	''' </summary>
	Public Function FileIsEmpty(filePath As String) As Boolean
		Dim file As New System.IO.FileInfo(filePath)
		If file.Length < 1 Then
			Return True
		Else
			Return False
		End If
	End Function
	''' <summary>
	''' Returns the number of pieces after splitting on the line break, so empty text still counts
	''' as 1 line.
	''' </summary>
	Public Function GetLineCount(textToCheck As String) As Integer
		Dim Lines = textToCheck.Split(ControlChars.CrLf)
		Return Lines.Length
	End Function
	''' <summary>
	''' True only when every identifying field and every custom field value is blank, neither date
	''' is valid, and Comments has text, i.e. the entry carries nothing but a comment.
	''' </summary>
	Public Function CommentsOnly(ByRef pPatient As Patient) As Boolean

		Dim ndx As Integer

		' With Resume Next, a check that raises an error is skipped and the next check runs.
		On Error Resume Next
		ndx = 0

		If pPatient.LastName.Trim.Length > 0 Then Return False
		If pPatient.FirstName.Trim.Length > 0 Then Return False
		If pPatient.AccountNumber.Trim.Length > 0 Then Return False
		If pPatient.MRN.Trim.Length > 0 Then Return False
		If SkateLib.Utilities.ValidDate(pPatient.DOB) Then Return False
		If SkateLib.Utilities.ValidDate(pPatient.AdmitDate) Then Return False
		If pPatient.InsuranceID.Trim.Length > 0 Then Return False
		If pPatient.Payer.Trim.Length > 0 Then Return False


		' Any custom field with a non-blank ActualValue makes the entry more than comments.
		If pPatient.CustomFields.Count > 0 Then
			'NOTE F/W we will capture custom fields at the header level
			For ndx = 0 To pPatient.CustomFields.Count - 1
				If pPatient.CustomFields.Item(ndx).ActualValue.Trim.Length > 0 Then Return False
			Next
		End If

		'Only trailing info are considered comments as the rest of the data are considered required fields.
		If pPatient.Comments.Trim.Length = 0 Then
			' An entry with no comment is not comments-only either; PatientIsEmpty covers that
			' case.
			Return False
		End If

		Return True

	End Function
	''' <summary>
	''' Same field checks as CommentsOnly, but here a comment also counts as content, so True means
	''' nothing at all was entered.
	''' </summary>
	Public Function PatientIsEmpty(ByRef pPatient As Patient) As Boolean

		Dim ndx As Integer

		On Error Resume Next
		ndx = 0

		If pPatient.LastName.Trim.Length > 0 Then Return False
		If pPatient.FirstName.Trim.Length > 0 Then Return False
		If pPatient.AccountNumber.Trim.Length > 0 Then Return False
		If pPatient.MRN.Trim.Length > 0 Then Return False
		If SkateLib.Utilities.ValidDate(pPatient.DOB) Then Return False
		If SkateLib.Utilities.ValidDate(pPatient.AdmitDate) Then Return False
		If pPatient.InsuranceID.Trim.Length > 0 Then Return False
		If pPatient.Payer.Trim.Length > 0 Then Return False

		If pPatient.Comments.Trim.Length > 0 Then Return False

		If pPatient.CustomFields.Count > 0 Then
			'NOTE F/W we will capture custom fields at the header level
			For ndx = 0 To pPatient.CustomFields.Count - 1
				If pPatient.CustomFields.Item(ndx).ActualValue.Trim.Length > 0 Then Return False
			Next
		End If

		Return True

	End Function
	''' <summary>
	''' Builds a name from the current time to the second, a dash and a random number. For example,
	''' Rnd() = 0.5 gives Int(4999.5 + 1) = 5000, and since Rnd stays below 1 the number is 1 to
	''' 9999.
	''' </summary>
	Public Function GenerateFileName() As String

		Dim lstrFile As String = ""
		Dim ldtNow As Date = Now()
		Dim lintRnd As Integer

		' Randomize reseeds from the timer so separate runs don't repeat the same random sequence.
		Randomize()
		lintRnd = Int(9999 * Rnd() + 1)

		lstrFile = Format(ldtNow, "yyyyMMddHHmmss") & "-" & _
									  lintRnd.ToString

		Return lstrFile

	End Function
	''' <summary>
	''' Writes an INI-style descriptor for a single-page PDF: a header section with the format,
	''' source document, page count and a finished status, then a Page 1 section pointing at the PDF
	''' with an empty text file entry. Returns False on a write error, otherwise whether the file
	''' now exists.
	''' </summary>
	Public Function GenerateGroupFile(pGroupPath As String, pPDFPath As String, _
									  pSourcePath As String, pNumPages As Integer) As Boolean

		Dim lstrTemp As String = ""
		Dim lsb As New System.Text.StringBuilder(200)

		lsb.Append("[GaltaTec]")
		lsb.Append(ControlChars.CrLf)

		lsb.Append("Image Format=PDF")
		lsb.Append(ControlChars.CrLf)

		lsb.Append("Document name=")
		lsb.Append(pSourcePath)
		lsb.Append(ControlChars.CrLf)

		lsb.Append("Total number of pages=")
		lsb.Append(pNumPages.ToString)
		lsb.Append(ControlChars.CrLf)

		lsb.Append("Print status=Printing finished successfully")
		lsb.Append(ControlChars.CrLf)

		lsb.Append("[Page 1]")
		lsb.Append(ControlChars.CrLf)

		lsb.Append("FileName=")
		lsb.Append(pPDFPath)
		lsb.Append(ControlChars.CrLf)

		lsb.Append("TextFileName=")
		lsb.Append(ControlChars.CrLf)

		lstrTemp = lsb.ToString
		Try
			' False for append means any existing file at pGroupPath is overwritten.
			Dim lsw As New System.IO.StreamWriter(pGroupPath, False)
			lsw.Write(lstrTemp)
			lsw.Flush()
			lsw.Close()
			lsw = Nothing
		Catch ex As Exception
			gobjLog.WriteEntry(ex)
			Return False
		End Try

		Return System.IO.File.Exists(pGroupPath)

	End Function
	Public Delegate Sub ShowAlertDelegate()
	''' <summary>
	''' Shows the sliding alert that reports how many files sit in the failure folder.
	''' </summary>
	Public Sub ShowAlert()

		' When called from a worker thread, the method re-enters itself on the UI thread through
		' Invoke, because form controls may only be touched there.
		If mainForm.txtAlert.InvokeRequired Then
			mainForm.txtAlert.Invoke(New ShowAlertDelegate(AddressOf ShowAlert))
		Else
			' Sales demo users never see the alert.
			If Not gobjCurrentUser Is Nothing Then
				If gobjCurrentUser.SalesDemo Then Exit Sub
			End If

			Dim x As Integer = 0
			Dim lblabel As String = ""
			Dim FailoverCount As Integer = GetFailoverCount()
			Const notificationBase = "Trace GaltaTec failed to transfer GaltaTec files to the Trace server. "

			' At least 1 is reported even when the folder is empty or unreadable, so the text
			' never says 0 files.
			If FailoverCount < 1 Then FailoverCount = 1

			If (FailoverCount = 1) Then
				lblabel = notificationBase & FailoverCount.ToString + " file pending."
			Else
				lblabel = notificationBase & FailoverCount.ToString + " files pending."
			End If

			' Any earlier alert is closed first so only one is on screen; errors, such as when
			' none is open yet, are ignored.
			Try
				alertForm.Close()
				alertForm = Nothing
			Catch ex As Exception

			End Try

			alertForm = New frmFailAlert

			' The form starts fully off the right edge of the primary working area, 30 pixels
			' above its bottom.
			alertForm.Left = Screen.PrimaryScreen.WorkingArea.Width
			alertForm.Top = Screen.PrimaryScreen.WorkingArea.Height - alertForm.Height - 30

			alertForm.lblAlert.Text = lblabel
			alertForm.Show()

			' Slides left 5 pixels per step. For a 300 pixel form, x runs 0 to 320 in 65 steps, so
			' the form moves 325 pixels and ends with its right edge 25 pixels inside the screen.
			For x = 0 To alertForm.Width + 20 Step 5
				alertForm.Left = alertForm.Left - 5
				alertForm.Refresh()
			Next
			alertForm.Refresh()
		End If

	End Sub
	''' <summary>
	''' Counts the files directly in the failure folder; a missing or unreadable folder gives 0.
	''' </summary>
	Public Function GetFailoverCount() As Integer
		Dim elemets() As String
		Dim path As String = gobjSettings.FailureDir
		Dim count As Integer = 0

		Try
			elemets = System.IO.Directory.GetFiles(path)
			count = elemets.Count()
		Catch
			count = 0
		End Try

		Return count
	End Function
	''' <summary>
	''' Moves the top-level files of pSourceDir into pDestDir, keeping their names. Returns False if
	''' listing fails or any single move fails; the remaining files are still attempted.
	''' </summary>
	Public Function MoveDirectory(pSourceDir As String, pDestDir As String) As Boolean
		Dim lstrSource As String = SkateLib.Utilities.EnsureBackSlash(pSourceDir)
		Dim lstrTarget As String = SkateLib.Utilities.EnsureBackSlash(pDestDir)
		Dim lstrSourceFile As String = ""
		Dim lstrDestFile As String = ""
		Dim larrFiles() As String
		Dim iNdx As Integer = 0
		Dim flgReturn As Boolean = True

		'If the folder is gone, consider this a success!
		If System.IO.Directory.Exists(lstrSource) = False Then
			Return True
		End If
		Dim lobjLogFV As SkateLib.LoggerFieldValues
		Try
			larrFiles = System.IO.Directory.GetFiles(lstrSource)

			If larrFiles.Length > 0 Then
				' Move each file into the target folder.
				For iNdx = 0 To larrFiles.Length - 1
					lstrSourceFile = larrFiles(iNdx)
					lstrDestFile = lstrTarget & SkateLib.Utilities.GetFilename(lstrSourceFile)
					' A file whose name already exists at the target is left in the source and
					' does not change the result.
					If System.IO.File.Exists(lstrDestFile) = False Then
						Try
							System.IO.File.Move(lstrSourceFile, lstrDestFile)
							' And keeps the result False once any move has failed.
							flgReturn = flgReturn And System.IO.File.Exists(lstrDestFile)
						Catch ex As Exception
							lobjLogFV = New SkateLib.LoggerFieldValues
							lobjLogFV.Add("Source File", lstrSourceFile)
							lobjLogFV.Add("Dest File", lstrDestFile)
							gobjLog.WriteEntry(ex, lobjLogFV)
							flgReturn = False
						End Try
					End If
				Next ' iNdx
			End If
		Catch ex As Exception
			lobjLogFV = New SkateLib.LoggerFieldValues
			lobjLogFV.Add("Source Dir", lstrSource)
			lobjLogFV.Add("Dest Dir", lstrTarget)
			gobjLog.WriteEntry(ex, lobjLogFV)
			flgReturn = False
		End Try
		Return flgReturn
	End Function
	''' <summary>
	''' Rounds the file size down to whole kilobytes (1,500,000 bytes gives 1464) and compares it
	''' with UploadFileSizeLimit. Over the limit, it logs a warning, shows a message and returns
	''' False.
	''' </summary>
	Public Function VerifyFileSize(pPath As String, pNumPages As Integer, Optional pScanned As Boolean = True) As Boolean

		Dim lstrError As String = ""
		Dim lobjLogFV As New SkateLib.LoggerFieldValues
		Dim llngFile As Long = 0
		Dim lobjInfo As IO.FileInfo

		Try
			lobjInfo = New System.IO.FileInfo(pPath)

			llngFile = lobjInfo.Length
			llngFile = llngFile \ 1024

		Catch ex As Exception
			' If the size can't be read it stays 0, which passes the limit check.
			gobjLog.WriteEntry(ex)
		End Try

		Try

			If llngFile > gobjSettings.UploadFileSizeLimit Then
				lobjLogFV.Add("FileSize", llngFile.ToString & "kb")
				lobjLogFV.Add("UploadFileSizeLimit", gobjSettings.UploadFileSizeLimit.ToString)
				gobjLog.WriteEntry(SkateLib.Logger.fcLogEntryTypes.fcWarning, _
													  "File size exceeded upload limits.", , lobjLogFV)
				' With more than one page, the message suggests using fewer pages; with a single
				' page the size can't be cut that way. pScanned picks the scan or print wording.
				If pNumPages > 1 Then
					If pScanned Then
						lstrError = "The number of pages scanned resulted in a file size that exceeds GaltaTec's upload limits. Please reduce the number of pages to scan, and try again."
					Else
						lstrError = "The number of pages captured resulted in a file size that exceeds GaltaTec's upload limits. Please reduce the number of pages printed, and try again."
					End If
				Else
					If pScanned Then
						lstrError = "The scanned file size exceeds GaltaTec’s upload limits because the attached scanner does not support the required resolution settings.  Please try another scanner to remedy the problem."
					Else
						lstrError = "The captured file size exceeds GaltaTec’s upload limits. Please contact customer support for resolution."
					End If
				End If
				MessageBox.Show(lstrError, "GaltaTec", _
									MessageBoxButtons.OK)
				Return False
			End If

			Return True

		Catch ex As Exception
			gobjLog.WriteEntry(ex)
			Return False
		End Try

	End Function
	''' <summary>
	''' A year above 1800 counts as set; an unassigned Date has year 1 and fails.
	''' </summary>
	Public Function ValidDate(pDate As Date) As Boolean
		If pDate.Year > 1800 Then
			Return True
		End If
		Return False
	End Function
	''' <summary>
	''' Builds one display line: a "Patient n - " prefix when pOrd is above 0, then last name, first
	''' name, account, date of birth (left blank if not valid) and payer, separated by two spaces.
	''' The admit date is added only when asked for and valid; any error gives an empty string.
	''' </summary>
	Public Function FormatPatientForList(pPatient As Patient, pOrd As Integer, Optional pIncludeAdmitDate As Boolean = False) As String

		Dim lstrPatient As String = ""
		Dim lsb As New System.Text.StringBuilder(200)

		Try
			If pOrd > 0 Then

				lsb.Append("Patient ")
				lsb.Append(pOrd.ToString)
				lsb.Append(" - ")

			End If

			lsb.Append(pPatient.LastName)
			lsb.Append(", ")
			lsb.Append(pPatient.FirstName)
			lsb.Append("  ")
			lsb.Append(pPatient.AccountNumber)
			lsb.Append("  ")

			If ValidDate(pPatient.DOB) Then
				lsb.Append(pPatient.DOB.ToShortDateString)
			End If

			lsb.Append("  ")
			lsb.Append(pPatient.Payer)

			If pIncludeAdmitDate And ValidDate(pPatient.AdmitDate) Then
				lsb.Append("  Admitted on ")
				lsb.Append(pPatient.AdmitDate.ToShortDateString)
			End If

			lstrPatient = lsb.ToString

		Catch ex As Exception
			gobjLog.WriteEntry(ex)
			lstrPatient = ""
		End Try

		Return lstrPatient

	End Function
	''' <summary>
	''' Returns the first scanN.tif in the working folder that doesn't exist yet, counting from 1;
	''' with scan1.tif and scan2.tif present it returns scan3.tif. WorkingFolder is joined directly,
	''' so it must end with a separator, and nothing reserves the name.
	''' </summary>
	Public Function GenerateScanFilePath() As String

		Dim lintIdx As Integer = 1
		Dim lstrFilePath As String = gobjSettings.WorkingFolder & "scan" & lintIdx.ToString & ".tif"

		While System.IO.File.Exists(lstrFilePath)
			lintIdx = lintIdx + 1
			lstrFilePath = gobjSettings.WorkingFolder & "scan" & lintIdx.ToString & ".tif"
		End While

		Return lstrFilePath

	End Function
	''' <summary>
	''' Writes the bitmaps as one multi-page TIFF. The first bitmap is saved with the MultiFrame
	''' flag, which opens the file; each later one is appended as a page through that first bitmap,
	''' and the Flush value finishes the file. Returns whether the file exists afterwards.
	''' </summary>
	Public Function SaveScanImage(pFilePath As String, pBmpArray As ArrayList) As Boolean

		Dim lobjCodec As System.Drawing.Imaging.ImageCodecInfo
		Dim lobjEnc As System.Drawing.Imaging.Encoder
		Dim lobjParam As System.Drawing.Imaging.EncoderParameter
		Dim lobjParams As System.Drawing.Imaging.EncoderParameters
		Dim lobjBmp As Bitmap
		Dim lobjTmpBmp As Bitmap
		Dim flgFirst As Boolean = True

		Try

			lobjCodec = GetEncoderInfo("image/tiff")
			lobjEnc = System.Drawing.Imaging.Encoder.SaveFlag
			lobjParams = New System.Drawing.Imaging.EncoderParameters(1)
			lobjParam = New System.Drawing.Imaging.EncoderParameter(lobjEnc, _
												CLng(System.Drawing.Imaging.EncoderValue.MultiFrame))
			lobjParams.Param(0) = lobjParam

			For Each lobjTmpBmp In pBmpArray
				If flgFirst Then
					lobjBmp = lobjTmpBmp
					lobjBmp.Save(pFilePath, lobjCodec, lobjParams)
					flgFirst = False
				Else
					' Each later bitmap must be added with FrameDimensionPage to become a new
					' page.
					lobjParam = New System.Drawing.Imaging.EncoderParameter(lobjEnc, _
													CLng(System.Drawing.Imaging.EncoderValue.FrameDimensionPage))
					lobjParams.Param(0) = lobjParam
					lobjBmp.SaveAdd(lobjTmpBmp, lobjParams)
				End If
			Next

			' The multi-frame file is not finished until this Flush is sent.
			lobjParam = New System.Drawing.Imaging.EncoderParameter(lobjEnc, _
													CLng(System.Drawing.Imaging.EncoderValue.Flush))
			lobjParams.Param(0) = lobjParam
			' With an empty list no bitmap was assigned, so this call throws and the method
			' returns False.
			lobjBmp.SaveAdd(lobjParams)

		Catch ex As NotImplementedException
			' Mono's libgdiplus has no SaveAdd: the pages are written by the managed TIFF writer.
			Try
				WriteMultiPageTiff(pFilePath, pBmpArray)
			Catch ex2 As Exception
				gobjLog.WriteEntry(ex2)
				Return False
			End Try
		Catch ex As Exception
			gobjLog.WriteEntry(ex)
			Return False
		End Try

		If System.IO.File.Exists(pFilePath) Then
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Returns the first installed image encoder whose MIME type matches.
	''' </summary>
	Private Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo

		Dim ndx As Integer
		Dim encoders As ImageCodecInfo()
		Dim encoder As ImageCodecInfo = Nothing

		encoders = ImageCodecInfo.GetImageEncoders()
		For ndx = 0 To encoders.Length - 1
			encoder = encoders(ndx)
			If encoder.MimeType = mimeType Then
				Return encoder
			End If
		Next ndx
		Return encoder

	End Function
	''' <summary>
	''' Builds a service client whose header carries the encrypted application GUID and pRHAID, with
	''' the proxy and URL applied. Any error is logged and Nothing is returned, so callers must
	''' check the result.
	''' </summary>
	Public Function ResolveWebService(pRHAID As String) As SkateServices.SkateServices

		Dim lobjServices As SkateServices.SkateServices
		Dim lobjHeader As SkateServices.SKInfoHeader

		Try

			lobjHeader = New SKInfoHeader
			lobjHeader.AppGUID = Encrypt(gobjSettings.AppGUID)
			lobjHeader.RHAID = Encrypt(pRHAID)

			lobjServices = New SkateServices.SkateServices
			SetProxy(lobjServices)

			lobjServices.SKInfoHeaderValue = lobjHeader

			' The default URL is used only when the user allows home mode and the settings have it
			' turned on; both sides of And are evaluated.
			If gobjCurrentUser.AllowHomeMode And gobjSettings.HomeMode Then
				lobjServices.Url = gobjSettings.DefaultWSURL
			Else
				lobjServices.Url = gobjCurrentUser.WSURL
			End If

			' Timeout is in milliseconds, so this is two minutes.
			lobjServices.Timeout = 120000

		Catch ex As Exception
			gobjLog.WriteEntry(ex)
			Return Nothing
		End Try

		Return lobjServices

	End Function
	''' <summary>
	''' BypassProxy leaves the service's proxy untouched. Otherwise an explicit server is used with
	''' local addresses bypassed, or the system default proxy if none is set. Explicit credentials
	''' need both a name and a password, otherwise the process default credentials are used. Errors
	''' are logged and the proxy is left unassigned.
	''' </summary>
	Public Sub SetProxy(ByRef pService As SkateServices.SkateServices)

		Dim lobjProxy As WebProxy
		Dim lobjCredential As NetworkCredential
		Dim lobjFieldValues As LoggerFieldValues

		If gobjSettings.BypassProxy Then
			Return
		End If

		Try

			If gobjSettings.ProxyServer.Length > 0 Then
				lobjProxy = New WebProxy(gobjSettings.ProxyServer, True)
			Else
				lobjProxy = WebProxy.GetDefaultProxy
			End If

			If lobjProxy Is Nothing Then
				Return
			End If

			If gobjSettings.ProxyUserName.Length > 0 And gobjSettings.ProxyPWD.Length > 0 Then
				lobjCredential = New NetworkCredential(gobjSettings.ProxyUserName, gobjSettings.ProxyPWD)
			Else
				lobjCredential = CredentialCache.DefaultCredentials
			End If

			If Not lobjCredential Is Nothing Then
				lobjProxy.Credentials = lobjCredential
			End If

			'Finally, everything is set, assign this object to the Proxy
			pService.Proxy = lobjProxy

		Catch ex As Exception
			lobjFieldValues = New LoggerFieldValues
			lobjFieldValues.Add("Proxy Server", gobjSettings.ProxyServer)
			gobjLog.WriteEntry(ex, lobjFieldValues)
		End Try

	End Sub
	''' <summary>
	''' Replaces the file's text with the Base64 output of Encrypt; an empty file stays empty
	''' because Encrypt returns empty input unchanged.
	''' </summary>
	Public Sub EncryptFile(filePath As String)
		Dim sr As New System.IO.StreamReader(filePath)
		Dim contents As String = ""

		contents = sr.ReadToEnd
		sr.Close()
		System.IO.File.Delete(filePath)

		contents = Encrypt(contents)

		Dim sw As New System.IO.StreamWriter(filePath)
		sw.Write(contents)
		sw.Flush()
		sw.Close()
	End Sub
	''' <summary>
	''' The contents are decrypted before the file is deleted, so a file that does not decrypt is left
	''' as it was; then the decrypted text is written.
	''' </summary>
	Public Sub DecryptFile(filePath As String)
		Dim sr As New System.IO.StreamReader(filePath)
		Dim contents As String = ""

		contents = sr.ReadToEnd
		sr.Close()
		contents = Decrypt(contents)

		System.IO.File.Delete(filePath)

		Dim sw As New System.IO.StreamWriter(filePath)
		sw.Write(contents)
		sw.Flush()
		sw.Close()
	End Sub
	''' <summary>
	''' Encrypts with Rijndael through the Encryption.Symmetric wrapper, using a key built from a
	''' fixed string, and returns Base64. Decrypt uses the same provider and key string, so changing
	''' either in one place makes earlier output unreadable.
	''' </summary>
	Public Function Encrypt(pStr As String) As String

		Dim lobjSym As Encryption.Symmetric
		Dim lobjKey As Encryption.Data
		Dim lobjData As Encryption.Data
		Dim lstrKey As String = "ENCRYPTION_KEY_PLACEHOLDER"
		Dim lstrRet As String = ""

		' Empty input comes back unchanged rather than encrypted, and Decrypt passes it through
		' the same way.
		If pStr.Length = 0 Then
			Return pStr
		End If

		lobjSym = New Encryption.Symmetric(Encryption.Symmetric.Provider.Rijndael, True)
		lobjKey = New Encryption.Data(lstrKey)

		lobjData = lobjSym.Encrypt(New Encryption.Data(pStr), lobjKey)

		lstrRet = lobjData.ToBase64

		Return lstrRet

	End Function

	''' <summary>
	''' Reverses Encrypt: the Base64 text is decoded, decrypted with the same key and returned as a
	''' string.
	''' </summary>
	Public Function Decrypt(pStr As String) As String

		Dim lobjSym As Encryption.Symmetric
		Dim lobjKey As Encryption.Data
		Dim lobjData As Encryption.Data
		Dim lobjPlain As Encryption.Data
		Dim lstrKey As String = "ENCRYPTION_KEY_PLACEHOLDER"
		Dim lstrRet As String = ""

		If pStr.Length = 0 Then
			Return pStr
		End If

		lobjSym = New Encryption.Symmetric(Encryption.Symmetric.Provider.Rijndael, True)
		lobjKey = New Encryption.Data(lstrKey)

		lobjData = New Encryption.Data
		lobjData.Base64 = pStr

		lobjPlain = lobjSym.Decrypt(lobjData, lobjKey)

		lstrRet = lobjPlain.ToString

		Return lstrRet

	End Function
	''' <summary>
	''' Trims and converts with CInt; text that doesn't convert, overflows or is Nothing gives 0.
	''' CInt rounds halves to even, so "2.5" gives 2 and "3.5" gives 4.
	''' </summary>
	Public Function StringToInt(pStr As String) As Integer

		Dim lintRet As Integer

		Try
			lintRet = CInt(pStr.Trim)
			Return lintRet
		Catch
			Return 0
		End Try

	End Function
	''' <summary>
	''' The match ignores case after trimming, so " yes " gives True; unrecognised text gives False,
	''' the same as an explicit no.
	''' </summary>
	Public Function StringToBool(pStr As String) As Boolean

		Dim lstrTemp As String = pStr.Trim
		Dim lstrCheck As String = lstrTemp.ToUpper

		Select Case lstrCheck
			Case "Y", "YES", "1", "TRUE"
				Return True
			Case "N", "NO", "0", "FALSE"
				Return False
			Case Else
				Return False
		End Select

	End Function
	''' <summary>
	''' Expects digits only: "1234567" becomes "123-4567", 10 digits become "123-456-7890", and 11
	''' become "1-123-456-7890". Other lengths come back as given, and an error returns the input.
	''' </summary>
	Public Function FormatPhone(pPhone As String) As String

		Try
			Select Case pPhone.Length
				Case 0
					Return ""
				Case 7
					Return pPhone.Substring(0, 3) & "-" & _
						pPhone.Substring(3, 4)
				Case 10
					Return pPhone.Substring(0, 3) & "-" & _
									  pPhone.Substring(3, 3) & "-" & _
									  pPhone.Substring(6, 4)
				Case 11
					Return pPhone.Substring(0, 1) & "-" & _
									  pPhone.Substring(1, 3) & "-" & _
									  pPhone.Substring(4, 3) & "-" & _
									  pPhone.Substring(7, 4)
				Case Else
					Return pPhone
			End Select
		Catch ex As Exception
			Return pPhone
		End Try

	End Function
	''' <summary>
	''' Keeps each single character that IsNumeric accepts, so "(123) 456-7890" gives "1234567890";
	''' Nothing or empty input gives "".
	''' </summary>
	Public Function StripNumeric(pNum As String) As String

		Dim intCheck As Integer = 0
		Dim strOneChar As String = ""
		Dim strRet As String = ""

		If pNum Is Nothing Then
			Return ""
		End If

		If pNum.Length = 0 Then
			Return ""
		End If

		For intCheck = 0 To pNum.Length - 1
			strOneChar = pNum.Substring(intCheck, 1)
			If IsNumeric(strOneChar) Then
				strRet &= strOneChar
			End If
		Next

		Return strRet

	End Function
	''' <summary>
	''' Checks each entry of a semicolon-separated list with ValidateFaxNumber, skipping empty
	''' entries such as the one after a trailing semicolon. Stops at the first invalid entry and can
	''' show which one; an empty list is valid.
	''' </summary>
	Public Function ValidateManualFaxNumberList(pDelimitedList As String, pShowMsg As Boolean) As Boolean

		Dim larrFaxNumbers() As String
		Dim ndx As Integer = 0
		Dim lstrSingleFaxNum As String = ""
		Dim lstrMsg As String = ""
		Dim flgReturn As Boolean = True

		If pDelimitedList.Length > 0 Then

			larrFaxNumbers = Split(pDelimitedList, ";")

			For ndx = 0 To larrFaxNumbers.Length - 1

				lstrSingleFaxNum = larrFaxNumbers(ndx)
				If lstrSingleFaxNum.Length > 0 Then

					If Not ValidateFaxNumber(lstrSingleFaxNum) Then

						flgReturn = False

						If pShowMsg Then

							lstrMsg = "The number entered (" & _
									lstrSingleFaxNum & ") in the ""Additional Fax " & _
									"Number"" field is not valid. The number must be a 4-5 digit " & _
									"extension, or a full 10-digit entry."

							MessageBox.Show(lstrMsg, "GaltaTec", _
											MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						End If

						Exit For

					End If

				End If

			Next

		Else
			flgReturn = True
		End If

		Return flgReturn

	End Function
	''' <summary>
	''' Walks the list the same way as ValidateManualFaxNumberList, but False here means an entry is
	''' on the blacklist. Entries reach FaxNumberExists as typed, not stripped to digits.
	''' </summary>
	Public Function CheckBlacklistNumbers(pDelimitedList As String, pBlacklist As cBlackList, pShowMsg As Boolean) As Boolean

		Dim larrFaxNumbers() As String
		Dim ndx As Integer = 0
		Dim lstrSingleFaxNum As String = ""
		Dim lstrMsg As String = ""
		Dim flgReturn As Boolean = True

		If pDelimitedList.Length > 0 Then

			larrFaxNumbers = Split(pDelimitedList, ";")

			For ndx = 0 To larrFaxNumbers.Length - 1

				lstrSingleFaxNum = larrFaxNumbers(ndx)
				If lstrSingleFaxNum.Length > 0 Then

					If pBlacklist.FaxNumberExists(lstrSingleFaxNum) Then

						flgReturn = False

						If pShowMsg Then

							lstrMsg = "The number entered (" & _
								lstrSingleFaxNum & ") in the ""Additional Fax " & _
									"Number"" field has been listed as a prohibited number, or is not available. Enter a different number and try again."

							MessageBox.Show(lstrMsg, "GaltaTec", _
											MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						End If

						Exit For

					End If

				End If

			Next

		Else
			flgReturn = True
		End If

		Return flgReturn

	End Function
	''' <summary>
	''' Only the digits count: 4 or 5 (an extension) or 10 are valid, and more than 10 only when
	''' they start with 011. So "011 44 ..." passes and an 11-digit "1 800 ..." fails.
	''' </summary>
	Public Function ValidateFaxNumber(pNum As String) As Boolean

		Dim strTest As String = StripNumeric(pNum)

		Select Case strTest.Length
			Case 4, 5, 10
				Return True
			Case Else
		End Select

		'Validate that when it is longer than 10, the number begins with 011
		If strTest.Length > 10 Then
			If strTest.StartsWith("011") Then
				'It is an international number
				Return True
			Else
				Return False
			End If
		End If

		Return False

	End Function

End Module
