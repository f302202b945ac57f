' Code-behind for the finalize checkboxes view; it adds no logic of its own.
Namespace PowerPoint.Finalization.Views
Public Class FinalizeCheckboxes

End Class
End Namespace
