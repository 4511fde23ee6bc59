''' <summary>
''' The small status window of long server calls and captures: basMain.ShowStatusForm sets its
''' caption and page, CloseStatusForm closes it.
''' </summary>
Public Class frmStatus

End Class
