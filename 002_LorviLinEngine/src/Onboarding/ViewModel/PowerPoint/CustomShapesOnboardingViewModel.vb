' Supplies the custom shapes onboarding text and the ribbon element it highlights, located through
' accessibility by a button id inside a group id and matched as a drop-down grid.
Imports System.Windows.Forms
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Onboarding.ViewModel.PowerPoint
    Public Class CustomShapesOnboardingViewModel
        Inherits OnboardingViewModelBase


        Private Const RibbonButtonId As String = "CustomShapeGallery"
        Private Const RibbonGroupId As String = "NativeButtonsGroup"

        Public Sub New()
            ' The highlight target is resolved here from the two ribbon ids; Title and SubTitle
            ' are read from Messages when the instance is created.
            ElementToHighlight = Accessibility.RibbonElement _
                .FromResourceIds(RibbonButtonId, RibbonGroupId, AccessibleRole.ButtonDropDownGrid)
        End Sub

        Public Overrides ReadOnly Property Title As String = Messages.Instance.CustomShapes.CustomShapesOnboardingTitle

        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.CustomShapes.CustomShapesOnboardingSubtitle

        Public Overrides Property ElementToHighlight As IHighlightableElement

    End Class
End Namespace
