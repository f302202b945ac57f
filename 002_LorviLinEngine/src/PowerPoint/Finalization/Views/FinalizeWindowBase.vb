' Base window that gives the Send and Finalize windows typed access to their view model by casting
' DataContext. Any other DataContext type makes the cast throw.
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.PowerPoint.Finalization.ViewModels
Namespace PowerPoint.Finalization.Views

Public Class FinalizeWindowBase
    Inherits WpfWindow
    Public ReadOnly Property ViewModel() As SendAndFinalizeWindowViewModelBase
        Get
            Return CType(DataContext, SendAndFinalizeWindowViewModelBase)
        End Get
    End Property
End Class
End Namespace
