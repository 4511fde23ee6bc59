''' <summary>
''' The feedback page of the tray's Tell Us! item; basMain.ShowTellUs navigates wb to it.
''' </summary>
Public Class frmTellUs

End Class
