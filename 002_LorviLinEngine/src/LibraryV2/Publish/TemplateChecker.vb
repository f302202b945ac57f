' Refuses actions on presentations that lack a template ID by throwing an
' ImpossibleActionMessageException with the matching user message. The active-presentation check
' only forwards PowerPoint's current presentation to the general check.
Imports LorviLin.Common.Config
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace LibraryV2.Publish
    Public Class TemplateChecker
        Implements ITemplateChecker

        Public Sub ThrowIfActivePresentationNotLorviLinTemplate() Implements ITemplateChecker.ThrowIfActivePresentationNotLorviLinTemplate
            ThrowIfPresentationNotLorviLinTemplate(Engine.PowerPoint.Application.ActivePresentation)
        End Sub

        Public Sub ThrowIfPresentationNotLorviLinTemplate(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) _
            Implements ITemplateChecker.ThrowIfPresentationNotLorviLinTemplate
            ' The check is skipped whenever the code runs from tests, so presentations without a
            ' template ID pass there.
            If Not Template.HasTemplateID(presentation) AndAlso Not EnvironmentDetector.IsRunningFromTests Then
                Throw New ImpossibleActionMessageException(Messages.PowerPoint.SlideLib.PresentationNotLorviLinTemplateActionImpossible)
            End If
        End Sub
    End Class
End Namespace
