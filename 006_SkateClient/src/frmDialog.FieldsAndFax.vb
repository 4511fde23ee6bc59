Option Strict Off
Option Explicit On

Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.Drawing.Printing

Imports SkateLib
Imports SkateClient.basUtilities
Imports SkateClient.basMain

Imports Gnostice.PDFOne

Partial Public Class frmDialog
    Inherits Form

    Private mcolRequiredLabels As New System.Collections.Generic.List(Of Label)

#Region "Methods Pertaining to Saving"
    
    Private Sub ResolveNotificationRecipients()

        'Radio Button rows are listed in level one of the tree
        'Checkboxes are listed in level 2
        Dim intFavoriteNum As Integer = 0
        Dim intGroupNum As Integer = 0

        'Set default
        mobjSkateItem.NotificationList = New cNotifyList

        If tvNotifyList.Nodes.Count > 0 Then
            Dim objFavoriteNode As TreeNode
            Dim objGroupNode As TreeNode
            Dim objNotify As cNotifyRecip

            'loop through the notification lists
            For intFavoriteNum = 0 To tvNotifyList.Nodes.Count - 1
                objFavoriteNode = tvNotifyList.Nodes(intFavoriteNum)

                'Determine if an exclusive radio button is selected
                If objFavoriteNode.Checked Then
                    objNotify = CType(objFavoriteNode.Tag, cNotifyRecip)
                    mobjSkateItem.NotificationList.Add(objNotify)
                End If

                'now check subnode checkboxes
                If objFavoriteNode.Nodes.Count > 0 Then
                    For intGroupNum = 0 To objFavoriteNode.Nodes.Count - 1
                        objGroupNode = objFavoriteNode.Nodes(intGroupNum)
                        'If the group is checked, add it too
                        If objGroupNode.Checked Then
                            objNotify = CType(objGroupNode.Tag, cNotifyRecip)
                            mobjSkateItem.NotificationList.Add(objNotify)
                        End If

                    Next intGroupNum
                End If

            Next intFavoriteNum

        End If

        ' The message is stored only when there is a recipient. Otherwise NotificationMessage
        ' keeps whatever value it already held.
        If mobjSkateItem.NotificationList.Count > 0 Then
            mobjSkateItem.NotificationMessage = txtNotifyMsg.Text
        End If

    End Sub

    ''' <summary>
    ''' Verifies the standard fields and determine if they have all required data
    ''' entered by calling the VerifyStandardFields routine.
    ''' </summary>
    Private Function VerifyRequiredFields(pPatient As Patient) As Boolean

        'Determines if a patient object has all required fields
        'as determined by the server in the mobjCustomFields collection
        Dim objCustomField As cCustomField
        Dim intRowCounter As Integer = 0

        'First verify standard fields
        If VerifyStandardFields(pPatient) = False Then Return False

        'Now verify custom fields
        If mobjCustomFields Is Nothing Then Return True

        If mobjCustomFields.Count < 1 Then Return True

        Try
            ' Values are read from the patient's own CustomFields, which BuildPatientsCustomFields
            ' copies from the server list. The count check above is made on mobjCustomFields.
            For intRowCounter = 0 To pPatient.CustomFields.Count - 1
                objCustomField = pPatient.CustomFields.Item(intRowCounter)
                ' Checkbox fields are exempt because an unchecked box is a legitimate value and
                ' may leave ActualValue empty.
                If objCustomField.Required AndAlso _
                    objCustomField.FieldType.ToUpper <> "B" AndAlso _
                    String.IsNullOrEmpty(objCustomField.ActualValue) Then Return False
            Next
        Catch ex As Exception
            If gflgLoggingOn Then gobjLog.WriteEntry(ex)
            Return False
        End Try

        'If we made it to here - no required field is empty
        Return True

    End Function

    ''' <summary>
    ''' Verifies that all STANDARD fields that contain entries designated as required are
    ''' present by looping through the fields object provided and return false
    ''' if any required fields are empty or invalid.
    ''' </summary>
    ''' <remarks>
    ''' Only validates the standard text fields - does not validate the checkbox
    ''' </remarks>
    Private Function VerifyStandardFields(pPatient As Patient) As Boolean

        Dim objStandardField As cStandardField
        Dim intRowCounter As Integer = 0

        'Ensure standard fields are present
        If mobjStandardFields Is Nothing Then Return True
        If mobjStandardFields.Count < 1 Then Return True

        Try

            'Only make comparison if data has been entered manually
            'otherwise we are comparing the original patient text
            'to patient data queried from the database, which may not be exactly
            'the same.
            If pPatient.PatientInfoSource = Patient.skPatientInfoSource.EnteredByUser Then
                For intRowCounter = 0 To mobjStandardFields.Count - 1
                    objStandardField = mobjStandardFields.Item(intRowCounter)

                    'We don't care here if it's optional
                    If objStandardField.IsRequired Then
                        Select Case objStandardField.FieldID

                        Case cStandardField.StandardFieldIDs.LastName
                            If pPatient.LastName.Length = 0 Then Return False
                        Case cStandardField.StandardFieldIDs.FirstName
                            If pPatient.FirstName.Length = 0 Then Return False
                        Case cStandardField.StandardFieldIDs.AccountNumber
                            If pPatient.AccountNumber.Length = 0 Then Return False
                        Case cStandardField.StandardFieldIDs.MRN
                            If pPatient.MRN.Length = 0 Then Return False
                        Case cStandardField.StandardFieldIDs.DOB
                            ' Dates are tested for validity rather than length, because an empty
                            ' or malformed date still has text.
                            If Utilities.ValidDate(pPatient.DOB) = False Then Return False
                        Case cStandardField.StandardFieldIDs.AdmitDate
                            If Utilities.ValidDate(pPatient.AdmitDate) = False Then Return False
                        Case cStandardField.StandardFieldIDs.InsuranceID
                            If pPatient.InsuranceID.Length = 0 Then Return False
                        Case cStandardField.StandardFieldIDs.Payer
                            If pPatient.Payer.Length = 0 Then Return False
                        End Select
                    End If
                Next
            End If

        Catch ex As Exception
            If gflgLoggingOn Then gobjLog.WriteEntry(ex)
        End Try

        Return True

    End Function

#End Region

#Region "Methods PertainingToDisplay"

    Private Sub ResolveStandardFieldDisplay()

        ' Each built-in required marker is shown only when the server marks that field as
        ' required.
        lblLNameReq.Visible = ResolveStandardFieldRequirement(cStandardField.StandardFieldIDs.LastName)
        lblFNameReq.Visible = ResolveStandardFieldRequirement(cStandardField.StandardFieldIDs.FirstName)
        lblAcctNoReq.Visible = ResolveStandardFieldRequirement(cStandardField.StandardFieldIDs.AccountNumber)
        lblMRNReq.Visible = ResolveStandardFieldRequirement(cStandardField.StandardFieldIDs.MRN)
        lblDOBReq.Visible = ResolveStandardFieldRequirement(cStandardField.StandardFieldIDs.DOB)
        lblAdmitDateReq.Visible = ResolveStandardFieldRequirement(cStandardField.StandardFieldIDs.AdmitDate)
        lblInsIDReq.Visible = ResolveStandardFieldRequirement(cStandardField.StandardFieldIDs.InsuranceID)
        lblPayerReq.Visible = ResolveStandardFieldRequirement(cStandardField.StandardFieldIDs.Payer)

    End Sub

    ''' <summary>
    ''' Returns whether a passed field is required by the server.
    ''' </summary>
    ''' <param name="pFieldType">One of the cStandardField.StandardFieldIDs fields.</param>
    Private Function ResolveStandardFieldRequirement(pFieldType As cStandardField.StandardFieldIDs) As Boolean

        Dim objStandardField As cStandardField

        Try
            ' A missing list, a missing field or an error all count as not required, so the marker
            ' stays hidden.
            If mobjStandardFields Is Nothing Then Return False
            If mobjStandardFields.Count = 0 Then Return False
            objStandardField = mobjStandardFields.ItemByType(pFieldType)
            If objStandardField Is Nothing Then Return False
            Return objStandardField.IsRequired
        Catch ex As Exception
            If gflgLoggingOn Then gobjLog.WriteEntry(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' If custom fields are defined at the server, create the required fields necessary to accomodate
    ''' input of data.
    ''' </summary>
    Private Sub BuildCustomFieldDisplay()

        'Create a custom field on the patient panel for every custom field
        'defined at the server.
        Dim pobjControl As Control
        Dim pobjTextBox As TextBox
        Dim pobjDTPicker As RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker
        Dim pobjComboBox As ComboBox
        Dim pobjCheckBox As CheckBox
        Dim pobjCustomLabel As Label
        Dim pobjRequiredLabel As Label
        Dim blnRequired As Boolean = False
        Dim intRowCounter As Integer = 0
        Dim intComboCounter As Integer = 0
        Dim intSelected As Integer = -1
        Dim objCustomField As cCustomField
        Dim strTmp As String = ""
        Dim intTabIndex As Integer = 0
        Dim intTop As Integer = 0
        Dim intLeft As Integer = 0
        Dim intSpacer As Integer = 5
        Dim flgLabelRequired As Boolean = False

        'Ensure custom fields are present
        If mobjCustomFields Is Nothing Then Return
        If mobjCustomFields.Count = 0 Then Return

        'Get the top of the custom field area so we can build our panel
        mlblLocation = lblComments.Location
        mtxtLocation = txtComments.Location

        ' Custom fields stack beneath the admit date picker. For example, a picker with Top 200
        ' and Height 20 puts the first field at 225. A 20-high text box then moves the next field
        ' to 250.
        intTop = dtpAdmitDate.Top + dtpAdmitDate.Height + intSpacer
        intLeft = cboPatPayer.Left
        ' Tab order continues from the admit date picker, so the custom fields are tabbed through
        ' before page range, comments and export.
        intTabIndex = dtpAdmitDate.TabIndex + 1

        'Provides the ability to scroll through all fields.
        pnlPatient.VerticalScroll.LargeChange = pnlPatient.VerticalScroll.SmallChange * 4

        Try
            For intRowCounter = 0 To mobjCustomFields.Count - 1
                objCustomField = mobjCustomFields.Item(intRowCounter)
                flgLabelRequired = True

                'Create a custom field object
                'textbox for text type
                'datetimepicker for date type
                'combo for selection type
                'checkbox for boolean type
                Select Case objCustomField.FieldType.ToUpper
                    Case "T"        'Text
                        pobjTextBox = New TextBox
                        pobjTextBox.Width = cboPatPayer.Width
                        pobjTextBox.MaxLength = 256
                        pobjTextBox.Text = objCustomField.DefaultValue
                        AddHandler pobjTextBox.TextChanged, AddressOf TextChangedHandler
                        pobjControl = pobjTextBox
                        blnRequired = objCustomField.Required
                    ' "A" uses the "g" format for date plus time, and "D" uses "d" for the short
                    ' date only.
                    Case "D", "A"       'Datetime or Alpha Datetime
                        pobjDTPicker = New RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker
                        pobjDTPicker.Width = dtpDOB.Width
                        pobjDTPicker.AcceptsBackSpaceKey = True
                        pobjDTPicker.AcceptsDeleteKey = True
                        If objCustomField.FieldType.ToUpper = "A" Then
                            pobjDTPicker.CustomFormat = "g"
                        Else
                            pobjDTPicker.CustomFormat = "d"
                        End If
                        pobjDTPicker.Format = DateTimePickerFormat.Custom
                        pobjDTPicker.ForeColor = Color.Black
                        pobjDTPicker.HighlightPackWhenDroppedDown = True
                        pobjDTPicker.JumpToNextFieldOnEdition = True
                        pobjDTPicker.NullString = "__/__/____"
                        pobjDTPicker.TabKeyNavigationMode = RenbeTra.SmartFieldPackEditor.FieldPackEditor.TabKeyNavigationModes.TabKeyNavigationDisabled
                        pobjDTPicker.Value = Nothing
                        ' A default that is not a date leaves Value as Nothing, so the picker
                        ' shows NullString instead of a date.
                        If IsDate(objCustomField.DefaultValue) Then
                            pobjDTPicker.Value = CDate(objCustomField.DefaultValue)
                        Else
                            pobjDTPicker.Value = Nothing
                        End If
                        AddHandler pobjDTPicker.ValueChanged, AddressOf CalendarChangedHandler
                        pobjControl = pobjDTPicker
                        blnRequired = objCustomField.Required
                    ' A checkbox carries its name as its own text, so it gets no separate label.
                    ' It never shows a required marker, because unchecked is a valid answer.
                    Case "B"        ' checkbox
                        flgLabelRequired = False
                        pobjCheckBox = New CheckBox
                        pobjCheckBox.Width = 240
                        pobjCheckBox.Text = objCustomField.FieldName
                        pobjCheckBox.Checked = Utilities.StringToBool(objCustomField.DefaultValue)
                        AddHandler pobjCheckBox.CheckedChanged, AddressOf CheckBoxCheckedChanged
                        pobjControl = pobjCheckBox
                        blnRequired = False
                    Case "N"
                        ' Create a text box that allows numbers only
                        pobjTextBox = New TextBox
                        pobjTextBox.Width = dtpDOB.Width
                        If IsNumeric(objCustomField.DefaultValue) Then
                            pobjTextBox.Text = objCustomField.DefaultValue
                        End If
                        AddHandler pobjTextBox.TextChanged, AddressOf TextChangedHandler
                        AddHandler pobjTextBox.KeyPress, AddressOf NumericKeyPressHandler
                        pobjControl = pobjTextBox
                        blnRequired = objCustomField.Required
                        
                    Case "S"        'selection
                        pobjComboBox = New ComboBox
                        pobjComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                        pobjComboBox.FlatStyle = FlatStyle.Flat
                        pobjComboBox.Width = cboPatPayer.Width
                        pobjComboBox.DropDownWidth = pobjComboBox.Width * 2
                        intSelected = 0
                        pobjComboBox.Items.Add("<none>")
                        For intComboCounter = 0 To objCustomField.CustomFieldValues.Count - 1
                            strTmp = objCustomField.CustomFieldValues.Item(intComboCounter)
                            pobjComboBox.Items.Add(strTmp)
                            ' The match is an exact, case-sensitive string comparison against
                            ' DefaultValue.
                            If strTmp = objCustomField.DefaultValue Then
                                intSelected = intComboCounter + 1
                            End If
                        Next
                        pobjComboBox.SelectedIndex = intSelected
                        AddHandler pobjComboBox.SelectedIndexChanged, AddressOf ComboSelectedIndexChanged
                        pobjControl = pobjComboBox
                        blnRequired = objCustomField.Required
                End Select

                ' The control is stored on the field object. Reading values and
                ' DestroyCustomFieldDisplay depend on this reference.
                objCustomField.FieldControl = pobjControl
                ' Tag holds the field name so a handler can identify which custom field raised the
                ' event.
                objCustomField.FieldControl.Tag = objCustomField.FieldName

                With pobjControl
                    .Left = intLeft
                    .Top = intTop
                    .TabIndex = intTabIndex
                End With

                'Adjust tabindex
                intTabIndex += 1

                'add to our form
                pnlPatient.Controls.Add(pobjControl)

                If flgLabelRequired Then
                    'Create the corresponding label
                    pobjCustomLabel = New Label
                    pobjCustomLabel.ForeColor = Color.Black
                    pobjCustomLabel.BackColor = Color.Transparent
                    objCustomField.FieldLabel = pobjCustomLabel

                    'Position and add to our panel
                    With pobjCustomLabel
                        ' A 3-pixel offset lines the label text up with the control text on the
                        ' same row.
                        .Top = intTop + 3
                        .Left = lblPatPayer.Left
                        .Width = lblPatPayer.Width
                        .TextAlign = lblPatPayer.TextAlign
                        .Text = objCustomField.FieldName & ":"
                    End With

                    pnlPatient.Controls.Add(pobjCustomLabel)
                Else
                    pobjControl.ForeColor = Color.Black
                End If

                If blnRequired Then
                    'Create the label that indicates that the field is required
                    pobjRequiredLabel = New Label
                    pobjRequiredLabel.AutoSize = False
                    pobjRequiredLabel.Width = 10
                    pobjRequiredLabel.ForeColor = Color.Red
                    pobjRequiredLabel.BackColor = Color.Transparent
                    pobjRequiredLabel.Font = lblLNameReq.Font
                    pobjRequiredLabel.Text = lblLNameReq.Text
                    pobjRequiredLabel.Top = pobjControl.Top
                    ' The marker sits directly to the right of the control, using the same font
                    ' and text as the built-in required markers.
                    pobjRequiredLabel.Left = pobjControl.Left + pobjControl.Width
                    pnlPatient.Controls.Add(pobjRequiredLabel)
                    mcolRequiredLabels.Add(pobjRequiredLabel)
                End If

                'Adjust top position
                intTop = intTop + pobjControl.Height + intSpacer

            Next

        Catch ex As Exception
            gobjLog.WriteEntry(ex)
        End Try

        'Position the controls below
        intTabIndex += 1
        lblPatPageRange.Top = intTop
        txtPatPageRange.Top = intTop
        txtPatPageRange.TabIndex = intTabIndex

        intTabIndex += 1
        lblComments.Top = txtPatPageRange.Top + txtPatPageRange.Height + intSpacer
        txtComments.Top = lblComments.Top + lblComments.Height
        txtComments.Height = 70
        txtComments.TabIndex = intTabIndex

        intTabIndex += 1
        chkExportPatient.Top = txtComments.Top + txtComments.Height + intSpacer
        ' Export is offered only to a logged-in user whose account allows it.
        chkExportPatient.Visible = (gobjCurrentUser.LoggedIn And gobjCurrentUser.AllowExport)
        chkExportPatient.TabIndex = intTabIndex

    End Sub

    ''' <summary>
    ''' Destroys all user-generated fields for this server
    ''' </summary>
    Private Sub DestroyCustomFieldDisplay()
        Dim pobjCustomField As cCustomField
        Dim intRowCounter As Integer = 0

        'Remove the required markers
        For Each pobjMarker As Label In mcolRequiredLabels
            pnlPatient.Controls.Remove(pobjMarker)
            pobjMarker.Dispose()
        Next
        mcolRequiredLabels.Clear()

        'Ensure custom fields are present
        If mobjCustomFields Is Nothing Then Return
        If mobjCustomFields.Count = 0 Then Return

        'Redraw the screen
        pnlPatient.ScrollControlIntoView(txtPatFirstName)

        'Loop through custom fields and remove everything from the screen
        For intRowCounter = 0 To mobjCustomFields.Count - 1
            pobjCustomField = mobjCustomFields.Item(intRowCounter)

            'Remove from screen
            Try
                pnlPatient.Controls.Remove(pobjCustomField.FieldControl)
                pnlPatient.Controls.Remove(pobjCustomField.FieldLabel)
                If pobjCustomField.FieldControl IsNot Nothing Then pobjCustomField.FieldControl.Dispose()
                If pobjCustomField.FieldLabel IsNot Nothing Then pobjCustomField.FieldLabel.Dispose()
            Catch ex As Exception
            End Try

        Next

    End Sub
    
    ''' <summary>
    ''' Builds custom fields found at the server to be used when patient information is
    ''' manually entered.
    ''' </summary>
    Private Sub BuildPatientsCustomFields(ByRef pPatient As Patient)

        'Copy the custom fields from the server to the patient
        Dim pobjCustomField As cCustomField
        Dim intRowCounter As Integer = 0
        Dim intFieldID As Integer = 0
        Dim strFieldName As String = ""
        Dim strFieldType As String = ""
        Dim strDefaultValue As String = ""
        Dim blnRequired As Boolean = False

        Try

            ' The patient always gets a fresh collection, even when the server defines no fields,
            ' so earlier values are dropped.
            pPatient.CustomFields = New cCustomFields
            If mobjSelectedServer.CustomFields.Count = 0 Then Return

            'Loop through and place
            For intRowCounter = 0 To mobjSelectedServer.CustomFields.Count - 1
                pobjCustomField = mobjSelectedServer.CustomFields.Item(intRowCounter)
                intFieldID = pobjCustomField.FieldID
                strFieldType = pobjCustomField.FieldType
                strFieldName = pobjCustomField.FieldName
                strDefaultValue = pobjCustomField.DefaultValue
                blnRequired = pobjCustomField.Required

                'Add to for consistency
                pPatient.CustomFields.Add(intFieldID, strFieldType, strFieldName, strDefaultValue, blnRequired, strDefaultValue)

            Next

        Catch ex As Exception
            gobjLog.WriteEntry(ex)
        End Try

    End Sub
#End Region

#Region "Handlers"

    Private Sub ComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim objCombo As ComboBox
        Dim objLogEntry As LoggerFieldValues

        ' Every input resets mainForm.ActivityLapse to zero, so typing or selecting counts as
        ' activity.
        mainForm.ActivityLapse = 0
    End Sub

    Private Sub TextChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Dim objText As TextBox
        mainForm.ActivityLapse = 0
    End Sub

    Private Sub CalendarChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Dim objCalendar As RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimeFieldPack
        Dim objDTPicker As RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker
        Dim objLogEntry As LoggerFieldValues
        mainForm.ActivityLapse = 0
    End Sub

    Private Sub NumericKeyPressHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim objText As TextBox
        Dim intNum As Integer = 0

        mainForm.ActivityLapse = 0

        ' Digits, Asc 8 (backspace) and Asc 46 (period) pass through. Every other key is discarded
        ' before it reaches the text box.
        If Not IsNumeric(e.KeyChar) And Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 46 Then
            'Ignore input
            e.Handled = True
            Return
        End If

        objText = CType(sender, TextBox)
        Try
            ' Val reads the leading number and ignores the rest, so this step does not reject
            ' further input.
            intNum = Val(objText.Text)
        Catch ex As Exception
            e.Handled = True
        End Try

    End Sub

    Private Sub CheckBoxCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim objCheck As CheckBox
        Dim objLogEntry As LoggerFieldValues

        mainForm.ActivityLapse = 0

    End Sub

#End Region

#Region "Methods Pertaining to Fax"

    Private Function ConfirmFaxDestinationsWithUser() As Boolean

        Dim pdlgConfirm As frmFaxConfirm

        ' The dialog is skipped when the user does not need fax validation or there is nothing to
        ' confirm. Skipping counts as confirmed.
        If gobjCurrentUser.IsFaxValidationRequired = False Then Return True
        If mobjSkateItem.FaxRecipients.Count = 0 And txtFaxNumber.Text.Length = 0 Then Return True

        pdlgConfirm = New frmFaxConfirm
        pdlgConfirm.InitializeDialog(mobjSkateItem.FaxRecipients, txtFaxNumber.Text)
        pdlgConfirm.ShowDialog(Me)
        Dim blnConfirmed As Boolean = pdlgConfirm.Confirmed
        pdlgConfirm.Dispose()

        'Return the result granted by the user
        Return blnConfirmed

    End Function

    Private Function ResolveFaxSettings() As Boolean

        Dim objChildNode As TreeNode
        Dim objFavoriteNode As TreeNode
        Dim objFaxRecip As cFaxRecip
        Dim intFavoriteNum As Integer = 0
        Dim strPgRng As String = ""

        mainForm.ActivityLapse = 0

        With mobjSkateItem
            'Set objects to default values
            .FaxRecipients = New cFaxRecips

            'loop through all checked objects in the favorites tree
            For Each objFavoriteNode In tvDestCodes.Nodes
                For Each objChildNode In objFavoriteNode.Nodes
                    'Place into our cFaxRecip collection
                    Try
                        If objChildNode.Checked Then
                            intFavoriteNum = CInt(objChildNode.Tag)
                            ' The child node tag is an index into the server's FaxRecipients
                            ' collection. The server list must not change between building the
                            ' tree and saving.
                            objFaxRecip = mobjSelectedServer.FaxRecipients.Item(intFavoriteNum)
                            .FaxRecipients.Add(objFaxRecip.DialID, objFaxRecip.GroupName, objFaxRecip.PhoneNumber, _
                                               objFaxRecip.RecipientName)
                        End If
                    Catch ex As Exception
                        gobjLog.WriteEntry(ex)
                    End Try
                Next objChildNode
            Next objFavoriteNode

            'Now try to get the blast list values
            For Each objFavoriteNode In tvFaxFavorites.Nodes
                Try
                    If objFavoriteNode.Checked Then
                        intFavoriteNum = CInt(objFavoriteNode.Tag)
                        ' Favorite tags index FaxFavorites, not FaxRecipients. The two trees must
                        ' be resolved against their own collections.
                        objFaxRecip = mobjSelectedServer.FaxFavorites.Item(intFavoriteNum)
                        .FaxRecipients.Add(objFaxRecip.DialID, objFaxRecip.GroupName, objFaxRecip.PhoneNumber, _
                                           objFaxRecip.RecipientName)
                    End If
                Catch ex As Exception
                    gobjLog.WriteEntry(ex)
                End Try
            Next

            'Ignore validity here, this will be determined at stamp time.
            .FaxNumber = txtFaxNumber.Text

            'Cover Sheet data
            .IncludeCover = chkIncludeCover.Checked
            ' Cover sheet text is copied only when a cover is included. Otherwise the item keeps
            ' its earlier cover values.
            If .IncludeCover Then
                .FaxSubject = txtSubject.Text
                .FaxTo = txtTo.Text
                .FaxToLocation = txtToLocation.Text
                .FaxFrom = txtFrom.Text
                .FaxCompany = txtCompany.Text
                ' The cover date is the time the settings are resolved, not the time the fax is
                ' sent.
                .FaxDate = Now()
                .FaxMessage = txtMessage.Text
            End If

            'All Pages or Just a Range
            If chkAllPages.Checked = True Or txtPages.Text.Length = 0 Then
                mobjSkateItem.FaxPages = "ALL"
            ElseIf txtPages.Text.Length > 0 Then
                mobjSkateItem.FaxPages = ResolvePageRangeValues(txtPages.Text)
            End If
        End With

        'All done
        Return True

    End Function

    ''' <summary>
    ''' Returns a properly formatted page range value.
    ''' </summary>
    ''' <param name="pRange">String containing a page range value as specified by the UI.</param>
    ''' <remarks>Allows only numbers, commas and dashes.</remarks>
    Private Function ResolvePageRangeValues(pRange As String) As String

        Dim strFormatted As String = ""
        Dim strTmp As String = ""
        Dim intRowCounter As Integer = 0

        If String.IsNullOrEmpty(pRange) Then Return ""

        ' Characters are filtered one at a time. Digits, commas and dashes are kept, and
        ' everything else, including spaces, is dropped. For example, "1-3, 5a" becomes "1-3,5".
        For intRowCounter = 0 To pRange.Length - 1
            strTmp = pRange.Substring(intRowCounter, 1)

            If IsNumeric(strTmp) Then
                strFormatted = strFormatted & strTmp
            ElseIf Not strTmp = "," AndAlso Not strTmp = "-" Then

            Else
                strFormatted = strFormatted & strTmp
            End If

        Next

        Return strFormatted

    End Function

    ''' <summary>
    ''' Creates the controls needed to provide fax control data
    ''' for the client.
    ''' </summary>
    Private Sub ResolveFaxControls()

        'get our settings and resolve the list of fax recipients
        Dim intRowCounter As Integer = 0
        Dim objFaxRecip As cFaxRecip
        Dim objFavoriteGroup As TreeNode = Nothing
        Dim objFaxNumber As TreeNode
        Dim objFirstNode As TreeNode = Nothing
        ' A starting value that no DialID is expected to have, so the first visible recipient
        ' always opens a new group node.
        Dim intLastDialID As Integer = -555
        Dim strGroupName As String = ""
        Dim objNote As cNote
        Dim L_HEIGHT As Integer = 30
        ' The tab is taller when manual entry is hidden. Tree views are set 30 pixels shorter than
        ' the tab: 200 with manual entry and 267 without.
        Const FORM_HEIGHT_NUM_INC As Integer = 230, FORM_HEIGHT_NUM_EXC As Integer = 297
        Dim lngNumGroupCount As Integer = 0


        'is a fax machine supported
        If FaxEquipped() = False Then
            'Hide the tab.
            tabMain.TabPages(2).Visible = False
        Else

            'Set the display properties of our controls
            tabMain.TabPages(2).Visible = True

            'Adjust the heights of our controls based on our settings
            If gobjCurrentUser.IsManualFaxEntryEnabled Then
                lblFaxNumber.Visible = True
                txtFaxNumber.Visible = True
                lblFaxInstructions1.Visible = True
                lblFaxInstructions2.Visible = True
                tabFaxNumbers.Height = FORM_HEIGHT_NUM_INC
                tvFaxFavorites.Height = tabFaxNumbers.Height - L_HEIGHT
                tvDestCodes.Height = tabFaxNumbers.Height - L_HEIGHT
            Else
                'Hide the appropriate controls and expand the treeview fields
                lblFaxNumber.Visible = False
                txtFaxNumber.Visible = False
                lblFaxInstructions1.Visible = False
                lblFaxInstructions2.Visible = False
                tabFaxNumbers.Height = FORM_HEIGHT_NUM_EXC
                tvFaxFavorites.Height = tabFaxNumbers.Height - L_HEIGHT
                tvDestCodes.Height = tabFaxNumbers.Height - L_HEIGHT
            End If

            'Resolve the fax favorites list
            tvFaxFavorites.Nodes.Clear()
            If mobjSelectedServer.FaxFavorites.Count > 0 Then
                For intRowCounter = 0 To mobjSelectedServer.FaxFavorites.Count - 1
                    objFaxRecip = mobjSelectedServer.FaxFavorites.Item(intRowCounter)

                    'Check the black list
                    If mobjSelectedServer.BlackList.FaxNumberExists(objFaxRecip.PhoneNumber) = False Then
                        objFaxNumber = tvFaxFavorites.Nodes.Add(objFaxRecip.RecipientName & " (" & _
                          basUtilities.FormatPhone(objFaxRecip.PhoneNumber) & ")")

                        ' Holds the index into mobjSelectedServer.FaxFavorites, which
                        ' ResolveFaxSettings reads back with CInt. Blacklisted entries are skipped
                        ' without shifting the indexes.
                        objFaxNumber.Tag = intRowCounter
                    End If

                Next
            End If

            tvDestCodes.Nodes.Clear()
            If mobjSelectedServer.FaxRecipients.Count > 0 Then

                'Add them sequentially
                For intRowCounter = 0 To mobjSelectedServer.FaxRecipients.Count - 1
                    objFaxRecip = mobjSelectedServer.FaxRecipients.Item(intRowCounter)

                    'check the black list
                    If mobjSelectedServer.BlackList.FaxNumberExists(objFaxRecip.PhoneNumber) = False Then

                        ' Groups are built by watching for a change in DialID between visible
                        ' recipients, so recipients sharing a DialID must be adjacent in
                        ' FaxRecipients. If the same DialID returns after another one, a second
                        ' group node with the same name is created.
                        If objFaxRecip.DialID <> intLastDialID Then

                            'update the current parent node text to show the number of members in that group
                            If Not objFavoriteGroup Is Nothing Then
                                ' The count is added to the finished group's text before the next
                                ' group starts. For example, "Lab" with three numbers becomes "Lab
                                ' (3)".
                                objFavoriteGroup.Text = objFavoriteGroup.Text & "    (" & lngNumGroupCount.ToString & ")"
                            End If


                            lngNumGroupCount = 1                'populate with 1 and increment the count

                            strGroupName = objFaxRecip.GroupName

                            intLastDialID = objFaxRecip.DialID

                            objFavoriteGroup = tvDestCodes.Nodes.Add(strGroupName)

                            'Capture the first node so we can select it
                            If objFirstNode Is Nothing Then
                                objFirstNode = objFavoriteGroup
                            End If

                        Else
                            lngNumGroupCount += 1               'if here then we increment the group count
                        End If
                        objFaxNumber = objFavoriteGroup.Nodes.Add(objFaxRecip.RecipientName & " (" & _
                                            basUtilities.FormatPhone(objFaxRecip.PhoneNumber) & ")")

                        ' The tag is the index into mobjSelectedServer.FaxRecipients, not the
                        ' position in the tree. Skipped blacklisted numbers leave gaps, but
                        ' ResolveFaxSettings can still find the right recipient with it.
                        objFaxNumber.Tag = intRowCounter

                    End If
                Next
                'after add all the nodes we need to update the last parent node with the number of child objects.

                If Not objFavoriteGroup Is Nothing Then
                    ' The last group never reaches the DialID-change branch, so its count is added
                    ' here.
                    objFavoriteGroup.Text = objFavoriteGroup.Text & "    (" & lngNumGroupCount.ToString & ")"
                End If

            End If

            'Resolve the cover sheet notes - if any
            cboCSNotes.Items.Clear()
            If mobjSelectedServer.CoversheetNotes.Count > 0 Then
                For intRowCounter = 0 To mobjSelectedServer.CoversheetNotes.Count - 1
                    objNote = mobjSelectedServer.CoversheetNotes.Item(intRowCounter)
                    cboCSNotes.Items.Add(objNote.Subject)
                Next
            End If

            'Cover page setting
            'If server requires a cover page to be sent, set IncludeCover to True and
            'disable the checkbox.
            chkIncludeCover.Checked = True   'always default to include cover
            If gobjCurrentUser.IsFaxCoversheetRequired = True Then
                chkIncludeCover.Enabled = False
            End If


            'Destination codes are listed in level 1 of the tree
            'Fax numbers are listed in level 2
            Try
                objFirstNode.Expand()
                objFirstNode.Collapse()
            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Returns whether or not the fax module is installed and a fax certificate is present
    ''' </summary>
    Private Function FaxEquipped() As Boolean

        Dim flgStatus As Boolean = False

        If mobjSelectedServer IsNot Nothing Then flgStatus = mobjSelectedServer.FaxCertEquipped
        Return flgStatus

    End Function
    
    Private Sub chkIncludeCover_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncludeCover.CheckedChanged

        mainForm.ActivityLapse = 0

        ' The item is updated here as well as in ResolveFaxSettings, so the flag follows the
        ' checkbox right away.
        mobjSkateItem.IncludeCover = chkIncludeCover.Checked
        gbCoversheet.Visible = chkIncludeCover.Checked
        If chkIncludeCover.Checked = True Then
            ' The destination group moves down to make room for the visible cover sheet group, or
            ' up when that group is hidden. The pages group always follows it, 12 pixels lower.
            gbDestCodes.Top = 301
        Else
            gbDestCodes.Top = 48
        End If
        gbPages.Top = gbDestCodes.Top + gbDestCodes.Height + 12

    End Sub

    Private Sub cboDestCodes_SelectedIndexChanged(sender As Object, e As EventArgs)
        mainForm.ActivityLapse = 0
    End Sub

    Private Sub chkAllPages_CheckedChanged(sender As Object, e As EventArgs) Handles chkAllPages.CheckedChanged
        mainForm.ActivityLapse = 0
        ' The range box is disabled while "all pages" is checked. ResolveFaxSettings also ignores
        ' its text then.
        lblPageRange.Enabled = Not chkAllPages.Checked
        txtPages.Enabled = Not chkAllPages.Checked
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub tsbtnSave_Click(sender As Object, e As EventArgs) Handles tsbtnSave.Click
        mainForm.ActivityLapse = 0
        Save()
    End Sub

    Private Sub tsbtnCancel_Click(sender As Object, e As EventArgs) Handles tsbtnCancel.Click
        mainForm.ActivityLapse = 0
        mflgClosing = True
        Cancel()
    End Sub

    Private Sub tsbtnLogin_Click(sender As Object, e As EventArgs) Handles tsbtnLogin.Click
        mainForm.ActivityLapse = 0
        Login()
    End Sub

    Private Sub tsbtnHelp_Click(sender As Object, e As EventArgs) Handles tsbtnHelp.Click
        mainForm.ActivityLapse = 0
        ShowHelp(sender, e)
    End Sub

    Private Sub mnuSave_Click(sender As Object, e As EventArgs) Handles mnuSave.Click
        mainForm.ActivityLapse = 0
        Save()
    End Sub

    Private Sub mnuCancel_Click(sender As Object, e As EventArgs) Handles mnuCancel.Click
        mainForm.ActivityLapse = 0
        Cancel()
    End Sub

    Private Sub mnuSettings_Click(sender As Object, e As EventArgs) Handles mnuSettings.Click
        mainForm.ActivityLapse = 0
        ' A new settings form is created and shown modally each time the menu is used.
        If settingsForm IsNot Nothing Then settingsForm.Dispose()
        settingsForm = New frmSettings
        settingsForm.Initialize()
        settingsForm.ShowDialog()
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As EventArgs) Handles mnuHelp.Click
        mainForm.ActivityLapse = 0
        ShowHelp(sender, e)
    End Sub

#End Region

End Class
