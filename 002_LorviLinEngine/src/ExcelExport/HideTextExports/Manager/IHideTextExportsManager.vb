' Declares switching and unhiding text exports in a wrapped presentation, with an event raised
' when visibility may have changed. Unhide's background flag defaults to False.
Imports LorviLin.Engine.ImportExcel.HideTextExports

Namespace ExcelExport.HideTextExports.Manager
Public Interface IHideTextExportsManager

    Event VisibilityMayHaveChanged()

    Sub SwitchVisibility(presentationWrapper As PresentationWrapper)
    Sub Unhide(presentationWrapper As PresentationWrapper, Optional powerPointMayBeInBackground As Boolean = False)

End Interface
End Namespace
