' Fills a temporary presentation with a fixed sample structure so the agenda can be previewed. The
' code keeps only the first slide and gives it a new title. It appends four kinds of sections with
' content slides and subsections, inserts a global TOC slide at position 2, and then refreshes the
' TOC. The fields are set at the start of BuildSamplePresentation and shared by the private
' helpers. Cancellation is checked once, after all slides are built and before the refresh.
Imports System.Threading
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.TemporaryDocument
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports PowerPointApplication = Microsoft.Office.Interop.PowerPoint.Application
Imports PowerPointPresentation = Microsoft.Office.Interop.PowerPoint.Presentation
Imports PowerPointShape = Microsoft.Office.Interop.PowerPoint.Shape
Imports PowerPointSlide = Microsoft.Office.Interop.PowerPoint.Slide
Imports PowerPointSlides = Microsoft.Office.Interop.PowerPoint.Slides
Imports PowerPointCustomLayout = Microsoft.Office.Interop.PowerPoint.CustomLayout
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.Preview

	Public Class TocSamplePresentationBuilder

		Private _newPresentation As PowerPointPresentation
		Private _presentationSlides As PowerPointSlides
		Private _tocSystem As TocController
		Private _contentSlideLayout As PowerPointCustomLayout


		Public Sub BuildSamplePresentation(newTemporaryPresentation As TemporaryPresentation,
										   statusDisplay As IStatusDisplay,
										   cancellationToken As CancellationToken)


			statusDisplay.Details = Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.PreparingPreview
			_newPresentation = newTemporaryPresentation.Presentation
			_presentationSlides = _newPresentation.Slides
			' The controller is bound to the sample presentation, and its options and TOC shapes
			' are loaded before any section slide is inserted.
			_tocSystem = TocControllerProvider.GetActiveController(_newPresentation)
			_tocSystem.RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()

			' Keep title slide & rename it
			Dim titleSlide = KeepOnlyTitleSlideWithNewTitle("Sample presentation")
			' Fill footer shapes
			FillFooterShapes(titleSlide)

			' Must be assigned before the sections are built, because AddContentSlide adds its
			' slides with this layout.
			_contentSlideLayout = GetContentSlideLayout()

			' Each step appends at the end of the presentation. Example: with only the title
			' slide, Count is 1, so the first divider goes to 2, its content slide to 3, and so
			' on.
			BuildUnnumberedSectionWithSubsections()
			BuildSectionWithALongName()
			BuildSectionWithoutSubsections()
			BuildAppendixSectionWithSubsections()


			' Inserted after the sections exist, at index 2, which moves every section slide down
			' by one.
			BuildGlobalTocSlide()

			If cancellationToken.IsCancellationRequested Then Return

			statusDisplay.Details = Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.RefreshingAgenda


			' Above Office 2013 the refresh runs directly on the hidden presentation; otherwise a
			' window is opened around the refresh.
			If OfficeVersionHelper.GetMajorVersionNumber() > OfficeVersionHelper.EOfficeVersion.Office2013 Then
				_tocSystem.PerformMinimalTocRefreshWithoutDoEvents()
			Else
				RefreshTocOnUnhiddenPresentation(newTemporaryPresentation)
			End If


		End Sub

		Private Function KeepOnlyTitleSlideWithNewTitle(title As String) As PowerPointSlide

			' The slides are gathered into a list before any is deleted, and the first is skipped,
			' so only slide 1 remains.
			_presentationSlides.ToList().Skip(1).ForEach(Sub(s) s.Delete())
			Dim titleSlide As PowerPointSlide = _presentationSlides(1)
			titleSlide.SetTitle(title, Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment.ppAlignLeft)
			Return titleSlide
		End Function

		Private Function GetContentSlideLayout() As PowerPointCustomLayout
			Dim layouts As Microsoft.Office.Interop.PowerPoint.CustomLayouts = _newPresentation.Designs(1).SlideMaster.CustomLayouts
			' "Title Only" layout not always exists (French version for instance) => to be safe, let's try to select it among all.
			For Each layout As PowerPointCustomLayout In layouts
				' Matches names containing both "title" and "only", or both "titre" and "seul",
				' ignoring case. "Title and Content" does not match.
				Dim layoutName As String = layout.Name
				' Exemples : English "Title Only", French "Titre seul"
				If (layoutName.ContainsWithStringComparison("title", StringComparison.OrdinalIgnoreCase) AndAlso layoutName.ContainsWithStringComparison("only", StringComparison.OrdinalIgnoreCase)) OrElse
				   (layoutName.ContainsWithStringComparison("titre", StringComparison.OrdinalIgnoreCase) AndAlso layoutName.ContainsWithStringComparison("seul", StringComparison.OrdinalIgnoreCase)) Then
					Return layout
				End If
			Next

			' "Title Only" layout not available
			' Microsoft template : 5th layout is "Content with Caption" : less content (1 text-place-holder) than "Title and Content"
			If layouts.Count > 3 Then
				Return layouts(4)
			End If

			' With three or fewer layouts, the last one is used.
			Return layouts(layouts.Count)
		End Function

		Private Shared Sub FillFooterShapes(titleSlide As PowerPointSlide)
			Dim allTitleShapes = FooterWrapper.GetAllTitleShapes(titleSlide)
			' Counts only non-title shapes, so for a title followed by two others the texts are
			' "Cover Reminder 1" and "Cover Reminder 2".
			Dim index As Integer
			For Each shape In allTitleShapes.Values
				If shape.IsTitlePlaceholder Then
					Continue For
				End If

				index += 1
				Dim textRange = shape.TextFrame.TextRange
				textRange.Text = "Cover Reminder " & index
			Next

		End Sub

		Private Sub BuildUnnumberedSectionWithSubsections()
			Dim unnumberedSectionName = "Unnumbered Section"
			' Neither an appendix nor numbered.
			AddSectionDivider(unnumberedSectionName, False, False)
			AddContentSlide($"First slide of {unnumberedSectionName}")
			BuildSubSection("First Subsection")
			BuildSubSection("Second Subsection")
		End Sub

		Private Sub BuildSectionWithALongName()
			Dim longSectionName =
					String.Format("Section {0}", "with a long name to check if formatting is correct. Lorem ipsum dolor sit amet, consectetuer adipiscing elit.")
			AddSectionDivider(longSectionName)
			Dim longSubsectionName =
					String.Format("Subsection {0}", "with a long name to check if formatting is correct. Lorem ipsum dolor sit amet, consectetuer adipiscing elit.")
			BuildSubSection(longSubsectionName)
		End Sub

		Private Sub BuildSectionWithoutSubsections()
			Dim sectionWithoutSubsectionsName = "Section without Subsections"
			AddSectionDivider(sectionWithoutSubsectionsName)
			AddContentSlide($"First slide of the {sectionWithoutSubsectionsName}")
		End Sub

		Private Sub BuildAppendixSectionWithSubsections()
			Dim appendixSectionName = "Appendix Section"
			' An appendix that stays numbered through the default.
			AddSectionDivider(appendixSectionName, True)
			BuildSubSection("Appendix Subsection")
		End Sub

		Private Sub BuildGlobalTocSlide()
			_tocSystem.InsertGlobalTocSlide(2, False)
		End Sub

		Private Sub AddSectionDivider(sectionName As String,
									  Optional sectionIsAppendix As Boolean = False,
									  Optional sectionIsNumbered As Boolean = True)
			' The controller takes the numbered flag before the appendix flag, which is the
			' reverse of this method's parameter order.
			_tocSystem.InsertSectionSlide(_presentationSlides.Count + 1, sectionName, sectionIsNumbered, sectionIsAppendix, False)
		End Sub

		Private Function AddContentSlide(title As String) As PowerPointSlide
			Dim newContentSlide As PowerPointSlide = _presentationSlides.AddSlide(_presentationSlides.Count + 1, _contentSlideLayout)
			newContentSlide.SetTitle(title, Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment.ppAlignLeft)

			Return newContentSlide
		End Function

		Private Sub BuildSubSection(subSectionName As String)
			Dim contentSlide As PowerPointSlide = AddContentSlide($"First slide of {subSectionName}")
			' The subsection starts at the content slide just added, using its current slide
			' index.
			_tocSystem.StartSubSection(contentSlide.SlideIndex, subSectionName, 1)
		End Sub

		Private Sub RefreshTocOnUnhiddenPresentation(samplePresentation As TemporaryPresentation)
			' A new window is opened before the refresh, and Finally hides the presentation again
			' even if the refresh throws.
			UnHide(samplePresentation)
			Try
				_tocSystem.PerformMinimalTocRefreshWithoutDoEvents()
			Finally
				ReHide(samplePresentation)
			End Try
		End Sub

		Private Shared Sub UnHide(samplePresentation As TemporaryPresentation)
			samplePresentation.Presentation.NewWindow()
		End Sub

		Private Shared Sub ReHide(samplePresentation As TemporaryPresentation)
			samplePresentation.EnsurePresentationIsHidden()
		End Sub


	End Class

End Namespace
