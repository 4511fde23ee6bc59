' File Name        : frmPrinters.vb
' Description      : Provides the means to choose the default printer.
Imports System.Drawing.Printing

''' <summary>
''' Dialog listing every installed printer except "GaltaTec". It hides rather than closes, so the
''' caller reads SelectedPrinter and Cancelled on the same instance afterwards.
''' </summary>
Public Class frmPrinters

    Private mstrSelectedPrinter As String = ""  'Holds which printer was selected
    Private mflgCancelled As Boolean = False    'Takes care of the cancel button
    Private mflgOnStartup As Boolean = False    'Is this invoked at startup


    'Read only property for allowing objects that invoke this object to get the selected printer
    Public ReadOnly Property SelectedPrinter() As String
        Get
            ' Empty until the user selects an item. OK does not require a selection, and
            ' Initialize does not reset this value, so an earlier pick survives reuse.
            Return mstrSelectedPrinter
        End Get
    End Property

    'Read only property that informs invokers if cancel was pressed
    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return mflgCancelled
        End Get

    End Property

    'Initializes the form
    Public Sub Initialize(ByVal pStartup As Boolean)

        ' Only on startup does Cancel ask the user to confirm.
        mflgOnStartup = pStartup
        ' Reset so a reused form does not report the previous cancel.
        mflgCancelled = False
        lstPrinters.Items.Clear()

        'First we need the default printer
        Dim objDocX As New PrintDocument()
        Dim objPrinter As PrinterSettings.StringCollection
        Dim intLoop As Integer = 0
        Dim strTemp As String = ""

        'Now lets get all the printers
        lstPrinters.Items.Clear()  'Clear out all printers
        objPrinter = PrinterSettings.InstalledPrinters
        For intLoop = 0 To objPrinter.Count - 1  'Loop through them all

            ' Only a printer named exactly "GaltaTec" is skipped; the installed order is kept.
            strTemp = objPrinter(intLoop).ToString

            'Only add printers different than GaltaTec
            If strTemp <> "GaltaTec" Then

                lstPrinters.Items.Add(objPrinter(intLoop).ToString)

            End If

        Next

    End Sub
    'A new printer was selected from the list
    Private Sub lstPrinters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstPrinters.SelectedIndexChanged
        'Assigns what has been selected to our variable
        mstrSelectedPrinter = lstPrinters.SelectedItem
    End Sub

    'Ok clicked
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        'clear cancel flag
        mflgCancelled = False

        'Hide the form
        Me.Hide()

    End Sub

    'The cancel button was clicked
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click


        Dim strMsg As String = ""

        'If this is a startup, tell the user to make sure what they are doing
        If mflgOnStartup Then

            strMsg = "If the default printer for your machine is not specified here, GaltaTec may fail " & _
                    "to properly reset your default printer after each GaltaTec capture." & vbCrLf & _
                    "Are you sure you wish to cancel?"

            ' On No the form stays open and Cancelled remains False.
            If MessageBox.Show(strMsg, "Default Printer", System.Windows.Forms.MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                mflgCancelled = True
                Me.Hide()

            End If

            'Otherwise, cancel as usual
        Else

            mflgCancelled = True
            Me.Hide()

        End If


    End Sub
End Class
