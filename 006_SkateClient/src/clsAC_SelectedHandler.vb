''' <summary>
''' Handler object of a selection made in an auto-complete list; Declares keeps one blank instance
''' (g_objBlankSelectedHandler). Nothing else in the program uses it.
''' </summary>
Public Class clsAC_SelectedHandler

End Class
