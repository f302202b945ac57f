' Shows a PowerPoint discovery message with a table-style title and subtitle, implementing no
' button interface, that points at the table style drop-down grid on the ribbon.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Imports System.Windows.Forms
Namespace Onboarding.ViewModel.PowerPoint
    Public Class TableStyleOnboardingDiscoveryWindowViewModel
        Inherits OnboardingViewModelBase

        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.TableStyle.Title
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.TableStyle.Subtitle

        ''' <summary>
        ''' The button label comes from Messages, while the group name "Format" is passed as a fixed
        ''' string.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(
                Messages.PowerPoint.ShapeManipulation.ShapeStyles.RibbonTableStyleButtonLabel,
                "Format",
                AccessibleRole.ButtonDropDownGrid)
    End Class
End Namespace
