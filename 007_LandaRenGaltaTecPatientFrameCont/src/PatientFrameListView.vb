' Shows patient frames stacked vertically and turns each frame's delete, edit and view clicks into
' one command event carrying that frame's index. The list field holds the frames. Refresh rebuilds
' the control collection from it by calling AddFrame in reload mode, which skips handler wiring
' and list insertion so nothing is duplicated. Removing a frame re-lays out the rest, so each
' frame's Index again matches its list position.
Imports System.Windows.Forms
Imports System.Drawing
Imports SkateLib.Sources
Imports SkateLib


Public Class PatientFrameListView

    Enum PatientFrameCommandType

        Delete = 0
        Edit = 1
        View = 2
        ' The capture dialog's names for the two change links: the edit link at the card's right,
        ' and the view link (hidden) that shares its place.
        ChangeRight = Edit
        ChangeLeft = View

    End Enum

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Created on first read of PatientFrames. The resize handler copes with it still being
    ''' Nothing.
    ''' </summary>
    Private mobjPatientFrames As List(Of PatientFrame)

    Public ReadOnly Property PatientFrames As List(Of PatientFrame)
        Get
            If (mobjPatientFrames Is Nothing) Then
                mobjPatientFrames = New List(Of PatientFrame)
            End If

            Return mobjPatientFrames
        End Get
    End Property


    Public Sub AddPatient(ByRef Patient As SkateLib.Patient)
        Dim objFrame As PatientFrame = AddPatientFrame()

        objFrame.Patient = Patient
        objFrame.DisplayPatient()
    End Sub


    Public Function AddPatientFrame() As PatientFrame
        Dim objFrame As New PatientFrame()
        AddFrame(objFrame, False)

        Return objFrame
    End Function

    ''' <summary>
    ''' Places the frame below the last control, sets Index to its position in the control
    ''' collection and stretches it to the client width. Only when isReload is False does it also
    ''' wire the click handlers and append the frame to the list.
    ''' </summary>
    Private Sub AddFrame(ByRef Frame As PatientFrame, ByVal isReload As Boolean)

        Dim top As Integer = 0


        If isReload = False Then
            AddHandler Frame.PatientDeleteClicked, AddressOf On_PatientDeleteClicked
            AddHandler Frame.PatientEditClicked, AddressOf On_PatientEditClicked
            AddHandler Frame.PatientViewClicked, AddressOf On_PatientViewClicked
        End If


        ' Frames sit flush: a first frame at Top 0 with Height 40 puts the next one at Top 40.
        If (Me.Controls.Count > 0) Then
            Dim objFrame As Control = Me.Controls(Me.Controls.Count - 1)
            top = objFrame.Top + objFrame.Height
        End If

        Me.Controls.Add(Frame)

        Frame.Index = Me.Controls.Count - 1
        Frame.Left = 0
        Frame.Top = top

        Frame.Width = Me.ClientRectangle.Width

        ' The count after adding sets the stripe: frame one (count 1) is white, frame two (count
        ' 2) cream, and so on.
        If (Me.Controls.Count Mod 2 = 1) Then
            Frame.BackColor = ColorTranslator.FromHtml("#FFFFFF")
        Else
            Frame.BackColor = ColorTranslator.FromHtml("#FAF4E1")
        End If

        If (isReload = False) Then
            mobjPatientFrames.Add(Frame)
        End If


        Frame.DisplayPatient()
    End Sub

    ''' <summary>
    ''' Only handler removal is guarded, so an out-of-range Index still throws at Item below.
    ''' </summary>
    Public Sub RemovePatient(ByVal Index As Integer)

        Try
            RemoveHandler mobjPatientFrames.Item(Index).PatientDeleteClicked, AddressOf On_PatientDeleteClicked
            RemoveHandler mobjPatientFrames.Item(Index).PatientEditClicked, AddressOf On_PatientEditClicked
            RemoveHandler mobjPatientFrames.Item(Index).PatientViewClicked, AddressOf On_PatientViewClicked
        Catch ex As Exception
        End Try

        Dim objRemovedFrame As PatientFrame = mobjPatientFrames.Item(Index)
        mobjPatientFrames.RemoveAt(Index)
        ' Runs before Dispose so the remaining frames are re-added with indexes and tops that
        ' close the gap.
        Me.Refresh()
        objRemovedFrame.Dispose()
    End Sub

    ''' <summary>
    ''' Re-adds frames in list order, recomputing each Index, Top and stripe colour.
    ''' </summary>
    Public Overloads Sub Refresh()
        Me.Controls.Clear()

        Dim objPatientFrame As PatientFrame
        For Each objPatientFrame In mobjPatientFrames
            AddFrame(objPatientFrame, True) ' Add the patient frame and set to reload.
        Next
    End Sub

    Public Sub Clear()

        ' A failure here, such as the list not yet existing, is ignored.
        Try
            mobjPatientFrames.Clear()
            Me.Controls.Clear()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' FrameIndex is the clicked frame's Index from the last layout.
    ''' </summary>
    Public Event PatientFrameCommandSelected(ByVal FrameIndex As Integer, ByVal FrameCommand As PatientFrameCommandType)

    Private Sub On_PatientEditClicked(ByVal SelectedIndex As Integer)
        RaiseEvent PatientFrameCommandSelected(SelectedIndex, PatientFrameCommandType.Edit)
    End Sub

    Private Sub On_PatientDeleteClicked(ByVal SelectedIndex As Integer)
        RaiseEvent PatientFrameCommandSelected(SelectedIndex, PatientFrameCommandType.Delete)
    End Sub

    Private Sub On_PatientViewClicked(ByVal SelectedIndex As Integer)
        RaiseEvent PatientFrameCommandSelected(SelectedIndex, PatientFrameCommandType.View)
    End Sub


    ''' <summary>
    ''' Only widths follow the resize; tops are kept.
    ''' </summary>
    Private Sub PatientFrameListView_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        If mobjPatientFrames Is Nothing Then
            Return
        End If

        Dim objPatientFrame As PatientFrame

        For Each objPatientFrame In mobjPatientFrames
            objPatientFrame.Width = Me.ClientRectangle.Width
        Next
    End Sub
End Class
