Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels

Namespace LibraryV2.UI.Pane.Views
    ''' <summary>
    ''' The popup shown beside a library item; it carries the item it was opened for.
    ''' </summary>
    Public Class ItemPopupViewModel
        Inherits NotifyPropertyChangedBase
        Implements IAttachedPopupViewModel

        Public Sub New(item As ItemViewModel)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As ItemViewModel

        Property ShouldBeClosed As Boolean Implements IAttachedPopupViewModel.ShouldBeClosed
    End Class
End Namespace
