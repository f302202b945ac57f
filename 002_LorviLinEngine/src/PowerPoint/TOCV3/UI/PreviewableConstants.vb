' Shared sizing values for the agenda preview and preset controls: toolbar button size and
' padding, thumbnail and preview dimensions, opacities and item margins.
Imports System.Windows
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views

Namespace PowerPoint.TOCV3.UI
    Public Class PreviewableConstants
        ' This class contains constants shared between the following classes:
        ' AgendaPresetCategoryControl.xaml, AgendaPresetCategoryViewModel.vb, AgendaCategoryControl.xaml, AgendaCategoryViewModel.vb, 
        ' PreviewControl.xaml, AgendaLivePreview
        Public Const ToolbarButtonSize As Double = 30
        Public Shared ReadOnly ToolbarButtonPadding As Thickness = New Thickness(3, 8, 3, 8)

        ''' <summary>
        ''' This takes its value from Item, so the thumbnails here match that view's opacity.
        ''' </summary>
        Public Shared ReadOnly ThumbnailOpacityLevel As Double = Item.ThumbnailOpacityLevel
        Public Shared ReadOnly Property DisabledThumbnailOpacityLevel As Double = 0.1
        Public Const PreviewThumbnailWidth As Double = 224
        Public Const PreviewThumbnailHeight As Double = 168
        Public Const PreviewLandscapeWidth As Double = 528
        Public Const PreviewPortraitWidth As Double = 338

        Private Const DistanceBetweenItems As Double = 16
        Private Const HalfDistanceBetweenItems As Double = DistanceBetweenItems / 2

        ''' <summary>
        ''' Each item gets half the spacing, 8, on every side, so two neighbouring items end up 16
        ''' apart.
        ''' </summary>
        Public Shared ReadOnly ItemMargin As Thickness = New Thickness(HalfDistanceBetweenItems, HalfDistanceBetweenItems, HalfDistanceBetweenItems, HalfDistanceBetweenItems)
        ''' <summary>
        ''' Negative horizontal margins of the same half cancel the items' outer horizontal spacing.
        ''' For example, the left edge is -8 + 8 = 0.
        ''' </summary>
        Public Shared ReadOnly ItemContainerMargin As Thickness = New Thickness(-HalfDistanceBetweenItems, HalfDistanceBetweenItems, -HalfDistanceBetweenItems, HalfDistanceBetweenItems)

    End Class

End Namespace
