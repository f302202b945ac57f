' Shows a PowerPoint discovery message about templates and styles that highlights the
' publish-changes push button and implements no button interface.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Imports System.Windows.Forms
Namespace Onboarding.ViewModel.PowerPoint
    Public Class TemplatesAndStylesOnboardingDiscoveryWindowViewModel
        Inherits OnboardingViewModelBase

        Public Overrides ReadOnly Property Title As String = Messages.Instance.Onboarding.AdminOnboarding.TemplatesAndStyles.Title
        Public Overrides ReadOnly Property SubTitle As String = Messages.Instance.Onboarding.AdminOnboarding.TemplatesAndStyles.Subtitle

        ''' <summary>
        ''' Both labels are read by control id from the add-in's ribbon through GetLabel when the
        ''' object is built, so the element uses the label text the ribbon reports at that moment.
        ''' </summary>
        Public Overrides Property ElementToHighlight As IHighlightableElement = New RibbonElement(
                OfficeAddin.LorviLinRibbon.GetLabel("PublishTemplatesAndStylesChangesButton"),
                OfficeAddin.LorviLinRibbon.GetLabel("TemplatesAndStylesGroup"),
                AccessibleRole.PushButton)
    End Class
End Namespace
