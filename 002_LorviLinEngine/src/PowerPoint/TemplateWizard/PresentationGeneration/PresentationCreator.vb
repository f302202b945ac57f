' Builds a new PowerPoint presentation from a named template and then fills its dynamic parts in a
' fixed sequence. The order is template insertion, then slide parts, then shape parts, then text.
' Each replacer gets the same presentation object and edits it in place before it is returned.
Imports System.Threading.Tasks
Imports System.Xml.XPath
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.PresentationGeneration.ShapeEdition
Imports LorviLin.Engine.PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
Imports LorviLin.Engine.PowerPoint.TemplateWizard.PresentationGeneration.TextEdition
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.TemplateWizard.PresentationGeneration
	Public Class PresentationCreator

		Private ReadOnly _templateInserter As TemplateInserter

		Private ReadOnly _slidePartsReplacer As SlidePartsReplacer
		Private ReadOnly _textPartsReplacer As TextPartsReplacer
		Private ReadOnly _shapePartsReplacer As ShapePartsReplacer

		''' <summary>
		''' Only the three replacers are taken from the bundle; the bundle itself is not kept.
		''' </summary>
		Public Sub New(templateInserter As TemplateInserter, dynamicPartsReplacers As DynamicPartsReplacers)
			_slidePartsReplacer = dynamicPartsReplacers.SlidePartsReplacer
			_textPartsReplacer = dynamicPartsReplacers.TextPartsReplacer
			_shapePartsReplacer = dynamicPartsReplacers.ShapePartsReplacer
			_templateInserter = templateInserter
		End Sub

		Public Async Function CreatePresentationAsync(templateName As String) As Task(Of Microsoft.Office.Interop.PowerPoint.Presentation)
			Log.Info("Template Wizard: creating new presentation")
			' The usage action is recorded before any work, so it is counted even when template
			' insertion throws.
			StatsTracker.TrackSingleAction(LorviLin.Stats.Tracking.LorviLinActions.TemplateWizardCVPartner)

			Dim presentation = _templateInserter.InsertTemplate(templateName)
			' The slide pass is awaited, so it is complete before the shape and text passes start
			' on the same presentation.
			Await _slidePartsReplacer.ReplaceAsync(presentation)
			_shapePartsReplacer.Replace(presentation)

			_textPartsReplacer.Update(presentation)
			Log.Info("Template Wizard: finished creating new presentation")
			Return presentation
		End Function

	End Class
End Namespace
