Imports CommandType = LandaRen.GaltaTec.PatientFrameControl.PatientFrameListView.PatientFrameCommandType

''' <summary>
''' Needs an X display (run under xvfb-run).
''' </summary>
Public Class PatientFrameListViewTests

    Private Shared Function Patient(ByVal pLast As String, ByVal pFirst As String) As SkateLib.Patient
        Dim pat As New SkateLib.Patient
        pat.LastName = pLast
        pat.FirstName = pFirst
        Return pat
    End Function

    ''' <summary>
    ''' Clicks one of a card's links the way the control sees a click.
    ''' </summary>
    Private Shared Sub ClickLink(ByVal pFrame As PatientFrame, ByVal pLinkName As String)
        Dim link As Control = pFrame.Controls(pLinkName)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(link, New Object() {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub ShowsAddedPatientsRaisesLinkCommandsAndRemovesCards()
        Dim view As New PatientFrameListView
        view.AddPatient(Patient("Doe", "Jane"))
        view.AddPatient(Patient("Roe", "Rick"))

        Assert.Equal(2, view.PatientFrames.Count)
        Assert.Equal(2, view.Controls.Count)
        Dim second As PatientFrame = view.PatientFrames(1)
        Assert.Equal("Roe,", second.Controls("lblLastName").Text)
        Assert.Equal("Rick", second.Controls("lblFirstName").Text)
        Assert.True(second.Top >= view.PatientFrames(0).Bottom)

        Dim seen As New List(Of String)
        AddHandler view.PatientFrameCommandSelected, Sub(index As Integer, command As CommandType) seen.Add(index & ":" & CInt(command))

        ClickLink(second, "lnkEdit")
        ClickLink(view.PatientFrames(0), "lnkDelete")
        ' The capture dialog opens its editor for ChangeRight (and ChangeLeft).
        Assert.Equal(New String() {"1:" & CInt(CommandType.ChangeRight), "0:" & CInt(CommandType.Delete)}, seen.ToArray())

        ' Removing the first card renumbers the rest, so the remaining card now reports index 0.
        view.RemovePatient(0)
        Assert.Equal(1, view.PatientFrames.Count)
        Assert.Same(second, view.PatientFrames(0))
        Assert.Equal(1, view.Controls.Count)
        seen.Clear()
        ClickLink(second, "lnkEdit")
        Assert.Equal(New String() {"0:" & CInt(CommandType.ChangeRight)}, seen.ToArray())
    End Sub

End Class
