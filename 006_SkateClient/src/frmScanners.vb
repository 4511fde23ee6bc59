' Purpose  : To prefereably allow the user to select the scanner if more then one exists. This is
'            supposed to be called from the administrative screen when the scanners tab is chosen.
' Written  : March 03, 2007
' 20080923: Added the possibility to see both scanners and cameras.
'           Given that cameras are not listed as TWAIN sources, the code for retrieving
'           the list of non-TWAIN video devices is lifted up from frmCam::InitDirectShowLib().

Imports AForge
Public Class frmScanners

    Private mstrSelectedDevice As String = ""
    Private mflgCancelled As Boolean = False

    Public Property SelectedDevice() As String
        Get
            Return mstrSelectedDevice
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as "", so Length is safe. OK stays disabled until a non-empty
            ' device is chosen.
            mstrSelectedDevice = If(value, "")
            cmdOK.Enabled = mstrSelectedDevice.Length > 0
        End Set
    End Property

    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return mflgCancelled
        End Get
    End Property


    Public Sub Initialize(ByVal pDeviceType As Integer)

        Dim eachSource As DTI.ImageMan.Twain.Identity   'Holds each source
        Dim intOS As Integer = basMain.GetOSVersion

        'Set the title
        Select Case pDeviceType
            ' Any other value keeps the designer title and lists TWAIN sources.
            Case TWAIN_SCANNER : Me.Text = "Trace GaltaTec - Choose a Scanner"
            Case TWAIN_CAMERA : Me.Text = "Trace GaltaTec - Choose a Camera"
        End Select

        'Set the default
        SelectedDevice = ""

        'Clear the listbox
        lstScanners.Items.Clear()


        ' Cameras are not TWAIN sources, so type 1 lists DirectShow video input devices instead.
        If (pDeviceType = TWAIN_CAMERA) Then
            PopulateNonTWAINList()
            Exit Sub
        End If


        'Add every source to the listbox
        For Each eachSource In basMain.gobjTwain.Sources
            ' The list holds product names only, so the caller gets a name, not the Identity.
            lstScanners.Items.Add(eachSource.ProductName)
        Next

    End Sub

    Private Sub PopulateNonTWAINList()

        Try

            Dim source As New AForge.Video.DirectShow.FilterInfoCollection(Video.DirectShow.FilterCategory.VideoInputDevice)

            lstScanners.Items.Clear()
            For Each deVideo As AForge.Video.DirectShow.FilterInfo In source
                lstScanners.Items.Add(deVideo.Name)
            Next deVideo

        Catch ex As Exception
            ' A failed enumeration is only logged. The dialog still shows an empty list with OK
            ' disabled.
            basMain.gobjLog.WriteEntry(ex, Nothing)
        End Try

    End Sub

    Private Sub lstScanners_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstScanners.SelectedIndexChanged
        SelectedDevice = lstScanners.SelectedItem
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        'Hide the form, and set the cancel
        mflgCancelled = True
        Me.Hide()

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        'Hide the form and clear cancel
        mflgCancelled = False
        Me.Hide()

    End Sub
End Class
