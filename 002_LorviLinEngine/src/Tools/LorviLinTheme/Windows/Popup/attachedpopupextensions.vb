' Swaps an item popup for a fixed popup wrapper when running in PowerPoint and the item is one of
' three PowerPoint item view model types. Any other popup is returned unchanged.
Imports LorviLin.Engine.LibraryV2.UI.Pane

Namespace Tools.LorviLinTheme.Windows.Popup
    Public Module AttachedPopupExtensions

        <System.Runtime.CompilerServices.Extension>
        Public Function AsFixedPopupViewModelIfAllowed(ByVal attachedPopupViewModel As Views.IAttachedPopupViewModel) As Views.IAttachedPopupViewModel
            Dim vm As Views.ItemPopupViewModel = TryCast(attachedPopupViewModel, Views.ItemPopupViewModel)
            ' The type tests use exact equality, so subclasses of these item types do not qualify.
            If vm IsNot Nothing AndAlso Engine.IsPowerPoint AndAlso (vm.Item.GetType() = GetType(ViewModels.ItemViewModels.PowerpointSlideDeckItemViewModel) OrElse vm.Item.GetType() = GetType(ViewModels.ItemViewModels.ShapeItemViewModel) OrElse vm.Item.GetType() = GetType(ViewModels.ItemViewModels.PowerPointTemplateItemViewModel)) Then
                Return New FixedPopupViewModel(attachedPopupViewModel)
            Else
                Return attachedPopupViewModel
            End If
        End Function

    End Module
End Namespace
