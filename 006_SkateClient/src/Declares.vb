' Declares one public clsAC_SelectedHandler variable that any code in the client can reach.
Imports SkateLib.clsTypes
Imports SkateLib.clsConstants

Module Declares
   Public g_objBlankSelectedHandler As clsAC_SelectedHandler
End Module
