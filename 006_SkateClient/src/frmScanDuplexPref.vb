''' <summary>
''' Records a duplex choice on OK, mapping the disabled option to DuplexDisabled and any other
''' selection to DuplexEnabled, then hides so the caller reads DuplexMode from the same instance.
''' </summary>
Public Class frmScanDuplexPref

    Private mDuplexMode As cSettings.skScanDuplexMode


    Public ReadOnly Property DuplexMode() As cSettings.skScanDuplexMode
        Get
            Return mDuplexMode
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        If optDuplexDisabled.Checked Then
            mDuplexMode = cSettings.skScanDuplexMode.DuplexDisabled
        Else
            mDuplexMode = cSettings.skScanDuplexMode.DuplexEnabled

        End If

        Me.Hide()

    End Sub
End Class
