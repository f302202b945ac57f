' Creates a presentation from a dynamic template by running the work through the injected
' dispatcher. It makes sure the result carries a template id and turns any failure into a
' TemplateWizardException.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.TemplateWizard.PresentationGeneration
	Public Class TemplateInserter

		Private Const DefaultTemplateId As String = "From Dynamic Template"

		Private ReadOnly _mainThreadDispatcher As IThreadDispatcher

		Public Sub New(mainThreadDispatcher As IThreadDispatcher)
			_mainThreadDispatcher = mainThreadDispatcher
		End Sub

		Public Function InsertTemplate(templateName As String) As Microsoft.Office.Interop.PowerPoint.Presentation
			' The dispatcher runs the creation and its result is passed straight back to the
			' caller.
			Return _mainThreadDispatcher.Dispatch(Function() DoInsertTemplate(templateName))
		End Function

		Private Shared Function DoInsertTemplate(templateName As String) As Microsoft.Office.Interop.PowerPoint.Presentation
			Try
				Dim dynamicTemplate As New DynamicTemplate(templateName)
				Dim pres = dynamicTemplate.CreateNewPresentation()
				' A template id already in the presentation is kept; the default is added only
				' when none is present.
				If Not Template.HasTemplateID(pres) Then
					Template.AddTemplateID(pres, DefaultTemplateId)
				End If
				Return pres
			Catch ex As Exception
				' The new message holds the template name and the original exception's message.
				Throw New TemplateWizardException($"Template Wizard: error while creating presentation from template {templateName}. {ex.Message}")
			End Try
		End Function

	End Class
End Namespace
