' Moves a static template between repositories by copying it into the destination and then
' deleting it from the source. Dynamic templates and templates that are open are refused up front
' with a logged MoveTemplateException, before anything is opened. The source file is opened
' read-only only to feed the destination's creation of a static template under the same short name
' and details.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Refresh.Template.Static
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.Powerpoint

Namespace PowerPoint.Templates.Services
    Public Class TemplateMoveService
        Implements ITemplateMoveService

        Private ReadOnly _presentationHelper As IPresentationHelper

        Public Sub New(presentationHelper As IPresentationHelper)
            Me._presentationHelper = presentationHelper
        End Sub

        Public Sub Move(templateId As String, sourceRepository As ITemplateRepository, destinationRepository As ITemplateRepository) Implements ITemplateMoveService.Move
            Dim templateToMove = sourceRepository.GetTemplate(templateId)

            If templateToMove.IsDynamic Then
                Log.Error("For now, we don't move dynamic templates")
                Throw New MoveTemplateException(Messages.PowerPoint.TemplateManager.CannotMoveDynamicTemplate, templateToMove.ShortName, sourceRepository.Name, destinationRepository.Name)
            End If

            If templateToMove.IsOpen() Then
                Log.Error("Cannot move template because it is open")
                Throw New MoveTemplateException(Messages.PowerPoint.TemplateManager.CannotMoveOpenTemplate, templateToMove.ShortName, sourceRepository.Name, destinationRepository.Name)
            End If

            Log.Info($"Moving template ""{templateToMove.ShortName}"" from ""{sourceRepository.Name}"" To ""{destinationRepository.Name}""")

            ' Set from inside the callback. It stays False if the callback never runs or if
            ' creation reports failure, and in that case the source template is not deleted.
            Dim isNewTemplateCreated = False

            _presentationHelper.WithOpenedReadOnlyPresentation(templateToMove.TemplatePath, Sub(pres As Microsoft.Office.Interop.PowerPoint.Presentation)
                                                                                                isNewTemplateCreated = destinationRepository.CreateStaticTemplate(pres, templateToMove.ShortName, templateToMove.Details)
                                                                                            End Sub)

            If isNewTemplateCreated Then
                sourceRepository.Delete(templateToMove.ID)
            End If
        End Sub

    End Class
End Namespace
