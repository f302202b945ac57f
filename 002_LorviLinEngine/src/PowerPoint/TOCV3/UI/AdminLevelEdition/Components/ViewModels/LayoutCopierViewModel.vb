' Copies TOC shapes between layout kinds. The user picks a source and a destination among the TOC,
' section divider and subsection divider layouts, with TOC into section divider as the default.
' The command passes every TOC layout of the presentation, with both picks, to
' TocShapes.ReplaceTocShapes.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
	Public Class LayoutCopierViewModel
		Public Property SourceLayoutType As TocTemplateShape.TemplateUseType = TocTemplateShape.TemplateUseType.Toc
		Public Property DestinationLayoutType As TocTemplateShape.TemplateUseType = TocTemplateShape.TemplateUseType.SectionDivider
		Public ReadOnly Property Layouts As List(Of LayoutChoice) = New List(Of LayoutChoice) From {
				New LayoutChoice(Messages.PowerPoint.Toc.TocName, TocTemplateShape.TemplateUseType.Toc),
				New LayoutChoice(Messages.PowerPoint.Toc.EditAgenda.SectionOptions.Title, TocTemplateShape.TemplateUseType.SectionDivider),
				New LayoutChoice(Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.Title, TocTemplateShape.TemplateUseType.SubSectionDivider)
			}
		Private ReadOnly _presentationWrapper As PresentationWrapper

		Public Sub New(presentationWrapper As PresentationWrapper)
			Me._presentationWrapper = presentationWrapper
		End Sub

		''' <summary>
		''' This initializer runs before the constructor body, but the lambda reads the wrapper and
		''' both picks only when it executes, so it sees their current values.
		''' </summary>
		Public ReadOnly Property CopyTocShapesCommand As ActionCommand = New ActionCommand(Sub()
																							   Dim allLayouts = Me._presentationWrapper.GetTocLayouts
																							   TocShapes.ReplaceTocShapes(allLayouts, Me.SourceLayoutType, Me.DestinationLayoutType)
																						   End Sub, True, "Edit Agenda: Copy Design")
	End Class
End Namespace
