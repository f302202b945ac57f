Namespace PowerPoint.Finalization.Views
Partial Public Class SendAndFinalizeWindow
    Inherits FinalizeWindowBase
End Class
End Namespace
