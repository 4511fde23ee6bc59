Public Class frmSearchResults
    Private mobjPatients As SkateLib.Patients
    Private mobjSelectedPatient As SkateLib.Patient
    Private mflgCanceled As Boolean = False
    Public ReadOnly Property SelectedPatient() As SkateLib.Patient
        Get
            Return mobjSelectedPatient
        End Get
    End Property
    Public ReadOnly Property Canceled() As Boolean
        Get
            Canceled = mflgCanceled
        End Get
    End Property
    Public Sub Initialize(ByVal pPatients As SkateLib.Patients)
        mobjPatients = pPatients
        Call DisplayPatients()
        dgvPatients.Select()
    End Sub
    Private Sub DisplayPatients()
        Dim objPatient As SkateLib.Patient
        Dim lngRowNumber As Integer = 0
        Dim objRow As DataGridViewRow
        ' Path.Combine: the image is read by GDI+, which does not take a backslash as a separator.
        Dim strPicturePath As String = System.IO.Path.Combine(Application.StartupPath, "HL7Icon.png")
        ' One bitmap is shared by all flagged rows; it is loaded on first use as a copy so the icon
        ' file is not held open, and loading throws if the icon file is missing.
        Dim objBitmap As Bitmap = Nothing
        ' One row is added up front and one after each patient but the last, so 3 patients give
        ' exactly 3 rows.
        If (dgvPatients.Rows.Count = 0) Then
            dgvPatients.Rows.Add()
        End If
        ' Rows are filled in patient order and the columns are not sortable, so a row index equals
        ' the patient's index in mobjPatients; both selection handlers rely on this.
        For lngRowNumber = 0 To mobjPatients.Count - 1
            objPatient = mobjPatients.Item(lngRowNumber)
            objRow = dgvPatients.Rows(lngRowNumber)
            If (objPatient.PatientInfoSource = SkateLib.Patient.skPatientInfoSource.skisPatientDemographicSystem) Then
                If objBitmap Is Nothing Then
                    Using objFileBitmap As New Bitmap(strPicturePath)
                        objBitmap = New Bitmap(objFileBitmap)
                    End Using
                End If
                objRow.Cells(0).Value = objBitmap
                objRow.Cells(0).ToolTipText = "Record received from patient management system."
            Else
                ' An empty 1x1 bitmap keeps the image column from drawing its default
                ' missing-image glyph.
                objRow.Cells(0).Value = New Bitmap(1, 1)
            End If
            objRow.Cells(1).Value = "Select"
            objRow.Cells(2).Value = objPatient.LastName & ", " & objPatient.FirstName
            If (basUtilities.ValidDate(objPatient.DOB)) Then
                objRow.Cells(3).Value = objPatient.DOB.ToShortDateString
            End If
            objRow.Cells(4).Value = objPatient.AccountNumber
            If (basUtilities.ValidDate(objPatient.AdmitDate)) Then
                objRow.Cells(5).Value = objPatient.AdmitDate.ToShortDateString
            End If
            objRow.Cells(6).Value = objPatient.MRN
            objRow.Cells(7).Value = objPatient.SiteID
            If lngRowNumber < mobjPatients.Count - 1 Then
                dgvPatients.Rows.Add()
            End If
        Next
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        mflgCanceled = True
        ' Setting the result ends ShowDialog and hides the form without closing it, so the caller can still
        ' read Canceled and SelectedPatient; Hide alone would leave the owner disabled under Mono.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub dgvPatients_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPatients.CellContentClick
        ' Column 1 is the Choose button column.
        If e.ColumnIndex = 1 Then
            mflgCanceled = False
            mobjSelectedPatient = mobjPatients.Item(e.RowIndex)
            ' Setting the result ends ShowDialog as Hide does; after Hide alone Mono leaves the owner disabled.
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub dgvPatients_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvPatients.KeyDown
        If e.KeyCode = Keys.Enter Then
            If dgvPatients.SelectedRows.Count > 0 Then
                mflgCanceled = False
                mobjSelectedPatient = mobjPatients.Item(dgvPatients.SelectedRows.Item(0).Index)
                ' Setting the result ends ShowDialog as Hide does; after Hide alone Mono leaves the owner disabled.
                Me.DialogResult = DialogResult.OK
            End If
        End If
    End Sub
End Class
