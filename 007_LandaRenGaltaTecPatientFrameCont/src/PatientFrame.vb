''' <summary>
''' A user control that shows one patient's last and first name, date of birth, account number, MRN
''' and site in labels, and turns clicks on its Edit, Delete and View links into events carrying the
''' frame's Index. The host sets Patient and Index, then calls DisplayPatient to fill the labels.
''' Setting Patient alone does not refresh the display. Resizing the control keeps the Edit and
''' Delete links anchored to its right edge.
''' </summary>
Public Class PatientFrame
  Private mobjPatient As SkateLib.Patient
  ''' <summary>
  ''' Index is sent with every link event so the host can tell which frame was clicked; it defaults
  ''' to 0.
  ''' </summary>
  Private mintIndex As Integer = 0

  Public Event PatientEditClicked(ByVal SelectedIndex As Integer)
  Public Event PatientDeleteClicked(ByVal SelectedIndex As Integer)
  Public Event PatientViewClicked(ByVal SelectedIndex As Integer)

  Friend Property Index() As Integer
    Get
      Return mintIndex
    End Get
    Set(ByVal value As Integer)
      mintIndex = value
    End Set
  End Property

  Public Property Patient() As SkateLib.Patient
    Get
      Return mobjPatient
    End Get
    Set(ByVal value As SkateLib.Patient)
      mobjPatient = value
    End Set
  End Property


  Friend Sub DisplayPatient()

    ' The labels are cleared first so that a frame with no patient shows blanks rather than the
    ' previous patient's data.
    lblLastName.Text = String.Empty
    lblFirstName.Text = String.Empty
    lblDOB.Text = String.Empty
    lblAcctNo.Text = String.Empty
    lblMRN.Text = String.Empty
    lblSite.Text = String.Empty

    ' Good Old Tool Tip
    Dim TT As New ToolTip
    TT.SetToolTip(lnkDelete, "Delete this patient.")
    TT.SetToolTip(lnkEdit, "Edit this patient.")

    If mobjPatient Is Nothing Then Exit Sub

    lblLastName.Text = String.Format("{0},", mobjPatient.LastName)
    lblFirstName.Text = mobjPatient.FirstName
    ' This places the first name right after the last-name label, which ends with the comma added
    ' above.
    lblFirstName.Left = lblLastName.Left + lblLastName.Width
    lblLastName.Visible = True
    lblFirstName.Visible = True

    ' Date of Birth
    If SkateLib.Utilities.ValidDate(mobjPatient.DOB) Then
      lblDOB.Text = mobjPatient.DOB.ToShortDateString
    End If

    'Acct, SiteID, MRN
    lblAcctNo.Text = mobjPatient.AccountNumber
    lblMRN.Text = mobjPatient.MRN
    lblSite.Text = mobjPatient.SiteID

  End Sub


  Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click

    ' Each link handler passes Index, not the Patient object.
    RaiseEvent PatientDeleteClicked(Index)

  End Sub

  Private Sub lnkDelete_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDelete.LinkClicked

    RaiseEvent PatientDeleteClicked(Index)

  End Sub


  Private Sub lnkEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEdit.Click


    RaiseEvent PatientEditClicked(Index)

  End Sub


  Private Sub lnkEdit_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkEdit.LinkClicked
    RaiseEvent PatientEditClicked(Index)

  End Sub


  Private Sub lnkView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkView.Click

    RaiseEvent PatientViewClicked(Index)

  End Sub

  Private Sub lnkView_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkView.LinkClicked

    RaiseEvent PatientViewClicked(Index)

  End Sub

  Private Sub PatientFrame_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

  End Sub

  Private Sub PatientFrame_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged

    ' Adjust link positions
    lnkEdit.Left = Me.Width - lnkEdit.Width - 8
    lnkDelete.Left = lnkEdit.Left - lnkDelete.Width

  End Sub
End Class
