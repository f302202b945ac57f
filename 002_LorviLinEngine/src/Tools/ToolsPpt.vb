' Static helpers over PowerPoint interop: they find shapes by tag, work out which slides are
' active or on screen and where a new slide should go, select slides, save and reopen copies,
' strip a presentation down to one slide design, find and break OLE links, set proofing language,
' and render layout thumbnails with placeholder outlines.
' GetInsertionLocationAfterLastSelectedSlide first asks GetActiveSlidesOrNothing. If that yields
' nothing, it falls back to GetInsertionLocationAfterFirstSelectedSlide, which uses
' GetCursorPosition in thumbnail and sorter views. Several helpers switch panes or view types and
' then restore them, so calling them changes the live window state. In Thumbnails,
' GetLayoutsImages exports one PNG per layout slide, and CreateThumbnailsAndDrawShapes pairs each
' file with its placeholder rectangles by position.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports System.IO
Imports System.IO.Compression
Imports LorviLin.Common.Config
Imports LorviLin.Common.Exceptions
Imports P = LorviLin.Common.Language.Messages.PowerPoint
Imports LorviLin.ContentRepository

Namespace Tools
	''' <summary>
	''' Not inheritable, with a private constructor, so only the shared members can be used.
	''' </summary>
	Public NotInheritable Class ToolsPpt
		Private Sub New()
		End Sub

		''' <summary>
		''' Returns every shape carrying the tag, in list order, with each shape added at most once
		''' because of Exit For. A Nothing tagValue matches any value. Null arguments give Nothing,
		''' and no match gives an empty list.
		''' </summary>
		Public Shared Function GetShapeListFromTag(shapes As List(Of Shape), tagName As String, Optional tagValue As String = Nothing) As List(Of Shape)
			If shapes Is Nothing OrElse tagName Is Nothing Then
				Return Nothing
			End If
			' Only the upper-cased name is compared, so a stored tag name is matched only in its
			' upper-case form.
			tagName = tagName.ToUpper
			Dim shapeList = New List(Of Shape)
			For Each sh As Shape In shapes
				Dim tagsList = sh.Tags
				For i = 1 To tagsList.Count
					If tagsList.Name(i) = tagName AndAlso (tagsList.Value(i) = tagValue OrElse tagValue Is Nothing) Then
						shapeList.Add(sh)
						Exit For
					End If
				Next
			Next
			Return shapeList
		End Function

		''' <summary>
		''' Same matching rule as GetShapeListFromTag, but stops at the first shape that matches in
		''' list order and returns Nothing when none does.
		''' </summary>
		Public Shared Function GetShapeFromTag(shapes As List(Of Shape), tagName As String, Optional tagValue As String = Nothing) As Shape
			If shapes Is Nothing OrElse tagName Is Nothing Then
				Return Nothing
			End If
			tagName = tagName.ToUpper
			For Each sh As Shape In shapes
				Dim tagsList = sh.Tags
				For i = 1 To tagsList.Count
					If tagsList.Name(i) = tagName AndAlso (tagsList.Value(i) = tagValue OrElse tagValue Is Nothing) Then
						Return sh
					End If
				Next
			Next
			Return Nothing
		End Function

#Region "Current or selected slides attributes"

		''' <summary>
		''' Uses only the slide's Application, so the result is the first selected shape in that
		''' application's active window, which need not be on this slide. Any failure yields
		''' Nothing.
		''' </summary>
		Friend Shared Function GetSelectedShape(slide As Slide) As Shape
			Try
				Return GetSelectedShape(slide.Application)
			Catch
				Return Nothing
			End Try
		End Function

		Private Shared Function GetSelectedShape(app As Application) As Shape
			Try
				' Any exception, for example when there is no active window or no shape selection,
				' is turned into Nothing.
				Return app.ActiveWindow.Selection.SaferShapes.FirstOrDefault
			Catch
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Pane indices passed to window.Panes.Item in normal view; TrySelectSlides and the
		''' GetDisplayedSlideIn helpers use them to move focus between panes.
		''' </summary>
		Private Enum PowerPointPanes
			ThumbnailOrOutline = 1
			Slide = 2
			Notes = 3
		End Enum

#End Region

		Public Shared Function GetOfficeUserName() As String
			If Path.GetFileNameWithoutExtension(My.User.Name) IsNot String.Empty Then
				Return Path.GetFileNameWithoutExtension(My.User.Name)
			ElseIf Path.GetFileNameWithoutExtension(System.Security.Principal.WindowsIdentity.GetCurrent().Name) IsNot String.Empty Then
				Return Path.GetFileNameWithoutExtension(System.Security.Principal.WindowsIdentity.GetCurrent().Name)
			Else
				Return ""
			End If
		End Function

		''' <summary>
		''' Outcome codes for locating a PowerPoint instance. Ok starts at 1, so a default zero
		''' value matches none of them.
		''' </summary>
		Friend Enum GetApplicationResult
			Ok = 1
			ErrorNotFound = 2
			ErrorMoreThanOneInstance = 3
			ErrorModalWindows = 4
			VBEBlocks = 5
			ProcessFoundButApplicationNotFound = 6
		End Enum

		''' <summary>
		''' A minimized window is maximized first, and AppActivate then brings it forward by its
		''' caption. A Nothing application does nothing, and any failure, such as a caption no
		''' window matches, is ignored.
		''' </summary>
		Public Shared Sub SetFocus(appP As Application)
			Try
				If appP Is Nothing Then
					Return
				End If
				If appP.WindowState = PpWindowState.ppWindowMinimized Then
					appP.WindowState = PpWindowState.ppWindowMaximized
				End If
				AppActivate(appP.Caption)

			Catch
			End Try
		End Sub

#Region "Select specific slides or shapes"

		''' <summary>
		''' Outside sorter and thumbnail views, the window is forced into normal view and the
		''' thumbnail or outline pane is activated before Select, so the selection is made in the
		''' slide list. Errors, including a Nothing window, are logged at info level and swallowed.
		''' </summary>
		Public Shared Sub TrySelectSlides(slides As SlideRange, window As DocumentWindow)
			Try
				If Not slides Is Nothing Then
					If window.ViewType <> PpViewType.ppViewSlideSorter AndAlso window.ViewType <> PpViewType.ppViewThumbnails Then
						window.ViewType = PpViewType.ppViewNormal
						Dim docPanes As Panes = window.Panes
						Dim docPane As Pane = docPanes.Item(PowerPointPanes.ThumbnailOrOutline)
						docPane.Activate()
					End If
					slides.Select()
				End If
			Catch ex As Exception
				Log.Info("TrySelectSlides", ex)
			End Try
		End Sub

#End Region

#Region "Current or selected slides attributes"

		''' <summary>
		''' gets position to insert after last selected slide or after cursor position (if not slide is selected in thumbnail or sorter)
		''' </summary>
		Public Shared Function GetInsertionLocationAfterLastSelectedSlide(application As Application) As Integer
			' Returns -1 when there is no active window or the notes page view is showing.
			' Otherwise the position after the highest active slide is used; for example, slides 2
			' and 5 selected give 6.
			Dim window = application.TryGetActiveWindow
			If window Is Nothing OrElse window.ViewType = PpViewType.ppViewNotesPage Then
				Return -1 ' Notes not supported
			End If
			' first try to find a slide in active slides
			Dim clickedSlides = GetActiveSlidesOrNothing(application)
			If clickedSlides IsNot Nothing Then
				Dim insertionLocation = GetLastSelectedSlideIndex(clickedSlides)
				Log.Info($"using GetLastSelectedSlideIndex, insertionLocation = {insertionLocation}")
				Return insertionLocation
			End If
			Return GetInsertionLocationAfterFirstSelectedSlide(window)
		End Function

		''' <summary>
		''' get last selected slide + 1
		''' </summary>
		''' <param name="activeSlides">active slides object</param>
		''' <returns></returns>
		Private Shared Function GetLastSelectedSlideIndex(activeSlides As SlideRange) As Integer
			' The range must hold at least one slide, because item 1 is read directly. Its order
			' need not follow slide order, so every item is scanned for the maximum; indexes 4, 2
			' and 7 give 8.
			Dim lastSlide = activeSlides(1)
			Dim biggestIndex = lastSlide.SlideIndex
			For j = 2 To activeSlides.Count
				Dim currentIndex = activeSlides(j).SlideIndex
				If currentIndex > biggestIndex Then
					biggestIndex = currentIndex
				End If
			Next
			Return biggestIndex + 1
		End Function

		'////////////////////////// INSERT A SLIDE MACROS /////////////////////

		Public Shared Function GetInsertionLocationAfterFirstSelectedSlide(targetWindow As DocumentWindow) As Integer
			' An empty presentation gives 1. In notes, outline or slide panes the result is the
			' current view slide's index plus one. Thumbnail and sorter panes defer to
			' GetCursorPosition, which can return 0. Any other pane gives -1.
			Dim presentation = targetWindow.Presentation
			Dim slides = presentation.Slides
			If slides.Count = 0 Then
				Log.Info($"no slide in presentation {presentation.Name}, insertionLocation = 1")
				Return 1
			End If
			Select Case targetWindow.ActivePane.ViewType
				Case PpViewType.ppViewNotesPage, PpViewType.ppViewOutline, PpViewType.ppViewSlide
					Dim currentSlide As Slide = CType(targetWindow.View.Slide, Slide)
					Dim insertionLocation = (currentSlide.SlideIndex + 1)
					Log.Info($"active view is Notes/Slide/Outline on window {targetWindow.Caption} of {presentation.Name}, insertionLocation = {insertionLocation}")
					Return insertionLocation
				Case PpViewType.ppViewSlideSorter, PpViewType.ppViewThumbnails
					Dim insertionLocation = GetCursorPosition(targetWindow)
					Log.Info($"active view is Thumbnails or slideSorter on window {targetWindow.Caption} of {presentation.Name}, insertionLocation = {insertionLocation}")
					Return insertionLocation
			End Select
			Log.Info($"active view is {targetWindow.ActivePane.ViewType} (not valid) on window {targetWindow.Caption} of {presentation.Name}, insertionLocation = {-1}")
			Return -1
		End Function

		''' <summary>
		''' Resolves the application's active window, which may be Nothing, and delegates to the
		''' window overload.
		''' </summary>
		Public Shared Function GetActiveSlidesOrNothing(appPpt As Application) As SlideRange
			Dim window = appPpt.TryGetActiveWindow
			Return GetActiveSlidesOrNothing(window)
		End Function

		''' <summary>
		''' Returns a one-slide range for the slide in view in notes or slide panes, and the
		''' selection's slide range in outline panes. In sorter or thumbnail panes it returns the
		''' selection's slide range, or Nothing when nothing is selected. Any other pane, no window,
		''' or an empty presentation gives Nothing.
		''' </summary>
		Public Shared Function GetActiveSlidesOrNothing(window As DocumentWindow) As SlideRange
			If IsNothing(window) Then
				Log.Info($"{NameOf(GetActiveSlidesOrNothing)}: window is Nothing => active slide range is Nothing")
				Return Nothing
			End If
			Dim presentation = window.Presentation
			Dim slides = presentation.Slides
			If slides.Count = 0 Then
				Log.Info($"{NameOf(GetActiveSlidesOrNothing)}: no slide in presentation {presentation.Name}, active slide range is Nothing")
				Return Nothing
			End If
			Select Case window.ActivePane.ViewType
				Case PpViewType.ppViewNotesPage, PpViewType.ppViewSlide
					Dim currentSlide As Slide = CType(window.View.Slide, Slide)
					Dim index = currentSlide.SlideIndex
					Log.Info($"{NameOf(GetActiveSlidesOrNothing)}: active view is Notes/Slide on window {window.Caption} of presentation {presentation.Name}, active slide range index is {index}")
					Return slides.Range(index)
				Case PpViewType.ppViewOutline
					Log.Info($"{NameOf(GetActiveSlidesOrNothing)}: active view is Outline on window {window.Caption} of presentation {presentation.Name}")
					Return window.Selection.SaferSlideRange
				Case PpViewType.ppViewSlideSorter, PpViewType.ppViewThumbnails
					Dim selection = window.Selection
					If selection.Type = PpSelectionType.ppSelectionNone Then
						Log.Info($"{NameOf(GetActiveSlidesOrNothing)}: active view is Thumbnails/SlideSorter and selection.Type is None on window {window.Caption} of presentation {presentation.Name}, active slide range is nothing")
						Return Nothing
					End If
					Log.Info($"{NameOf(GetActiveSlidesOrNothing)}: active view is Thumbnails/SlideSorter on window {window.Caption} of presentation {presentation.Name}")
					Return selection.SaferSlideRange
			End Select
			Log.Info($"{NameOf(GetActiveSlidesOrNothing)}: active view is {window.ActivePane.ViewType} (not valid) on window {window.Caption} of presentation {presentation.Name}, active slide range is nothing")
			Return Nothing
		End Function

		''' <summary>
		''' Gets the slide displayed in window if we're using normal view
		''' Treats case where the selected view is note and there is no selection in the thumbnails
		''' </summary>
		''' <returns>The slide displayed in window, or nothing</returns>
		Public Shared Function GetDisplayedSlide(window As DocumentWindow) As Slide
			' The window-level view type is checked first. Only normal view looks at the active
			' pane, whose notes and thumbnail or outline cases briefly move focus to the slide
			' pane to read the slide. Sorter view and empty presentations give Nothing.
			Dim presentation = window.Presentation
			If presentation.Slides.Count = 0 Then
				Return Nothing
			End If
			Select Case window.ViewType
				Case PpViewType.ppViewSlide
					Return window.View.Slide
				Case PpViewType.ppViewNormal
					Select Case window.ActivePane.ViewType
						Case PpViewType.ppViewNotesPage
							Return GetDisplayedSlideInNotes(window)
						Case PpViewType.ppViewOutline, PpViewType.ppViewThumbnails
							Return GetDisplayedSlideInThumbnailOrOutline(window)
						Case PpViewType.ppViewSlide
							Return window.View.Slide
						Case Else
							Return Nothing
					End Select
				Case PpViewType.ppViewSlideSorter
					Return Nothing
			End Select

			Return Nothing
		End Function

		''' <summary>
		''' View.Slide is read with the slide pane active. The Finally block puts focus back on the
		''' notes pane even when the read throws.
		''' </summary>
		Private Shared Function GetDisplayedSlideInNotes(window As DocumentWindow) As Slide
			Try
				window.Panes.Item(PowerPointPanes.Slide).Activate()
				Return window.View.Slide
			Finally
				window.Panes.Item(PowerPointPanes.Notes).Activate()
			End Try
		End Function

		''' <summary>
		''' The selection is captured before the slide pane is activated, because moving focus can
		''' change it. Afterwards the thumbnail or outline pane is reactivated and the captured
		''' slides are reselected, so the user's selection survives the call.
		''' </summary>
		Private Shared Function GetDisplayedSlideInThumbnailOrOutline(window As DocumentWindow) As Slide
			Dim selectedSlideRange As Microsoft.Office.Interop.PowerPoint.SlideRange = TryGetSlideRangeFromSelection(window)
			Try
				window.Panes.Item(PowerPointPanes.Slide).Activate()
				Return window.View.Slide
			Finally
				window.Panes.Item(PowerPointPanes.ThumbnailOrOutline).Activate()
				If selectedSlideRange IsNot Nothing Then
					selectedSlideRange.Select()
				End If
			End Try
		End Function

		''' <summary>
		''' get selected slide range, empty if no selection
		''' </summary>
		''' <param name="window">the PowerPoint window</param>
		Private Shared Function TryGetSlideRangeFromSelection(window As DocumentWindow) As SlideRange
			' Any exception while reading the selection gives Nothing.
			Try
				Return window.Selection.SaferSlideRange
			Catch
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' gets selection in thumbnails
		''' </summary>
		''' <param name="window">the PowerPoint window</param>
		''' <returns>0 if not in thumbnail or slide sorter view</returns>
		Private Shared Function GetCursorPosition(window As DocumentWindow) As Integer
			' Returns 0 for an empty presentation or panes other than thumbnails and sorter.
			' Otherwise the result is the current view slide's index plus one, so slide 3 gives 4.
			Dim presentation = window.Presentation
			Dim slides = presentation.Slides
			If slides.Count = 0 Then
				Log.Info($"{NameOf(GetCursorPosition)}: no slide in presentation {presentation.Name}, cursorPosition = {0}")
				Return 0
			End If
			Select Case window.ActivePane.ViewType
				' With nothing selected, the window is switched to slide view and back before
				' View.Slide is read. The window's view is therefore reset as a side effect.
				Case PpViewType.ppViewThumbnails
					' fix bug happening when the focus is on thumbnail then current slide in thumbnail
					If window.Selection.Type = PpSelectionType.ppSelectionNone Then
						window.ViewType = PpViewType.ppViewSlide
						window.ViewType = PpViewType.ppViewNormal
					End If
					Dim currentSlide = CType(window.View.Slide, Slide)
					Dim cursorPosition = currentSlide.SlideIndex + 1
					Log.Info($"{NameOf(GetCursorPosition)}: View is Thumbnails in window {window.Caption} of {presentation.Name}, cursorPosition = {cursorPosition}")
					Return cursorPosition
				Case PpViewType.ppViewSlideSorter
					' fix bug happening when the focus is on thumbnail then current slide in thumbnail
					If window.Selection.Type = PpSelectionType.ppSelectionNone Then
						window.ViewType = PpViewType.ppViewSlide
						window.ViewType = PpViewType.ppViewSlideSorter
					End If
					Dim currentSlide = CType(window.View.Slide, Slide)
					Dim cursorPosition = currentSlide.SlideIndex + 1
					Log.Info($"{NameOf(GetCursorPosition)}: View is SlideSorter in window {window.Caption} of {presentation.Name}, cursorPosition = {cursorPosition}")
					Return cursorPosition
			End Select
			Log.Info($"{NameOf(GetCursorPosition)}: View is {window.ActivePane.ViewType} (invalid) in window {window.Caption} of {presentation.Name}, cursorPosition = {0}")
			Return 0
		End Function

		' Releases obj forcing the obj to be nullable
		Public Shared Sub NaR(Of T)(ByRef obj As T)
			' Releases the runtime wrapper when there is one, then clears the caller's variable
			' through ByRef so that variable can no longer be used.
			If Not obj Is Nothing Then
				Runtime.InteropServices.Marshal.ReleaseComObject(obj)
			End If
			obj = Nothing
		End Sub
#End Region

		''' <summary>
		''' fix bug where the left and right panes are not updating when current slide is updated
		''' </summary>
		''' <param name="pres"></param>
		Public Shared Sub ForceSlidePaneRefresh(pres As Presentation)
			' Opens a second window on the presentation, minimizes it and closes it at once.
			' Existing windows are left as they are, and any failure is ignored.
			Try
				' trick to change the window view for refresh
				Dim win = pres.NewWindow
				win.WindowState = PpWindowState.ppWindowMinimized
				win.Close()
			Catch
			End Try
		End Sub

		''' <summary>
		''' Makes 150 no-change edits so that they fill the undo history in place of the earlier
		''' steps.
		''' </summary>
		Public Shared Sub ClearUndoStack(ByRef appP As Application)
			PerformDummyAction(appP, 150)
		End Sub

		''' <summary>
		''' Assigns the first slide's background back color to itself the given number of times, so
		''' the content ends as it started. A count below 1 does nothing. A missing active
		''' presentation or a presentation with no slides throws inside the Try and is silently
		''' ignored.
		''' </summary>
		Private Shared Sub PerformDummyAction(ByRef appP As Application, times As Integer)
			Try
				If times < 1 Then
					Return
				End If
				Dim pres = appP.ActivePresentation
				Dim slide = pres.Slides(1)
				Dim color = slide.Background.Fill.BackColor
				For i = 1 To times
					color.RGB = color.RGB
				Next
			Catch

			End Try
		End Sub

		''' <summary>
		''' Only placeholders can qualify; Nothing and other shapes give False. A placeholder
		''' without a text frame qualifies when it holds an auto shape, and one with a text frame
		''' qualifies when it has no text or its text is empty.
		''' </summary>
		Public Shared Function IsUnpublishablePlaceholder(sh As Shape) As Boolean
			If sh Is Nothing OrElse sh.Type <> MsoShapeType.msoPlaceholder Then
				Return False
			End If

			If sh.HasTextFrame = MsoTriState.msoFalse Then
				Return sh.PlaceholderFormat.ContainedType = MsoShapeType.msoAutoShape
			End If

			With sh.TextFrame
				If .HasText = MsoTriState.msoFalse Then
					Return True
				End If
				With .TextRange
					Return String.IsNullOrEmpty(.Text)
				End With
			End With
		End Function

		''' <summary>
		''' Straight horizontal or vertical connectors legitimately have one zero dimension, so
		''' connectors count only when both are zero. A 100 by 0 connector gives False, while a 100
		''' by 0 rectangle gives True.
		''' </summary>
		Public Shared Function IsShapeSizeZeroAndNotConnector(shape As Shape) As Boolean
			If shape.Connector = MsoTriState.msoTrue Then
				' for connector we check that the 2 dimensions are 0
				Return shape.Height = 0 AndAlso shape.Width = 0
			Else
				Return shape.Height = 0 OrElse shape.Width = 0
			End If
		End Function

		''' <summary>
		''' True for title, centered title and vertical title placeholders. Any exception while
		''' reading the placeholder type gives False.
		''' </summary>
		Public Shared Function IsTitlePlaceholder(shape As Shape) As Boolean
			Dim placeholderFormat = shape.PlaceholderFormat
			Try
				Select Case placeholderFormat.Type
					Case PpPlaceholderType.ppPlaceholderTitle,
						PpPlaceholderType.ppPlaceholderCenterTitle,
						PpPlaceholderType.ppPlaceholderVerticalTitle
						Return True
				End Select
			Catch
				Return False
			End Try
			Return False
		End Function

		''' <summary>
		''' Each window whose active pane shows a master view or the notes page is switched to slide
		''' view and then to normal. The first failure is logged and rethrown as a user message,
		''' which stops the loop, so later windows keep their view.
		''' </summary>
		Public Shared Sub ForceViewToNormalWhenInMasterOrNote(presentation As Presentation)
			Dim windows = presentation.Windows
			For Each window In windows
				Try
					Select Case CType(window.ActivePane.ViewType, PpViewType)
						Case PpViewType.ppViewHandoutMaster, PpViewType.ppViewMasterThumbnails, PpViewType.ppViewNotesMaster, PpViewType.ppViewSlideMaster, PpViewType.ppViewTitleMaster, PpViewType.ppViewNotesPage
							window.viewtype = PpViewType.ppViewSlide
							window.viewtype = PpViewType.ppViewNormal
					End Select
				Catch ex As Exception
					Log.[Error]("Forcing the view to normal failed", ex)
					Throw New ErrorMessageException(P.UnableToForceViewToNormal)
				End Try
			Next
		End Sub

		''' <summary>
		''' save a presentation that is not already saved with ppt format (vba hardcoded)
		''' </summary>
		Friend Shared Function PromptSaveAsIfNeverSaved(presentation As Presentation) As Boolean
			' An empty Path means the presentation was never saved to disk, so the Save As dialog
			' is shown. The result is True when the file already exists on disk or the user saves
			' it, and False when the user cancels.
			If String.IsNullOrEmpty(presentation.Path) Then
				Return PromptUserToSave(presentation)
			End If
			Return True
		End Function

		''' <summary>
		''' Without a name, the desktop path plus the presentation name is proposed. The
		''' presentation is activated first because the dialog step works through the application
		''' rather than on this presentation.
		''' </summary>
		Friend Shared Function PromptUserToSave(presentation As Presentation, Optional newFileFullName As String = Nothing) As Boolean
			If newFileFullName Is Nothing Then newFileFullName = Path.Combine(FileSystem.DesktopPath, presentation.Name)
			presentation.TryActivate(0)
			Return PromptUserToSaveActivePresentation(presentation.Application, newFileFullName)
		End Function

		Private Shared Function PromptUserToSaveActivePresentation(application As Application, newFileFullName As String) As Boolean
			' Show returns 0 when the user cancels. Execute then performs the save under the name
			' the user chose.
			With application.FileDialog(MsoFileDialogType.msoFileDialogSaveAs)
				.AllowMultiSelect = False
				.Title = P.Print.SaveBeforeContinue
				.InitialFileName = newFileFullName
				' Cancel
				If .Show = 0 Then
					Return False
				End If

				.Execute()
			End With
			Return True
		End Function

		' helper to use the interop correct function to save with extension.
		Public Shared Function SaveCopyAsAndOpen(presentation As Presentation, fullName As String) As Presentation
			' The extension is compared in lower case, so "deck.PPT" is saved in the legacy binary
			' format. Every other extension gets the Open XML presentation format.
			Select Case Path.GetExtension(fullName).ToLowerInvariant
				Case ".ppt"
					presentation.SaveCopyAs(fullName, PpSaveAsFileType.ppSaveAsPresentation, MsoTriState.msoTriStateMixed)
				Case Else
					presentation.SaveCopyAs(fullName, PpSaveAsFileType.ppSaveAsOpenXMLPresentation, MsoTriState.msoTriStateMixed)
			End Select
			Dim app = presentation.Application
			' Opens the saved copy as read-write, not untitled, with a window, and returns it. The
			' original presentation stays open as it was.
			Dim newPresentation = app.Presentations.Open(fullName, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
			If PathHelper.IsHttps(newPresentation.FullName) Then
				Log.Info("be careful, using SaveCopyAs in a folder that is synched in Sharepoint, then opening it results in a file that won't be saved properly later")
			End If
			Return newPresentation
		End Function

		Friend Shared Sub ClosePresentationIfOpened(presentationPath As String)
			' Paths are compared in their structured form. Only the first open presentation that
			' matches is closed, and its unsaved changes are discarded.
			For Each presentation As Presentation In Engine.PowerPoint.Application.Presentations
				If presentationPath.ToStructuredPath.Equals(presentation.FullName.ToStructuredPath) Then
					presentation.CloseWithoutSaving()
					Exit For
				End If
			Next
		End Sub


#Region "Create blank presentation"

		''' <summary>
		''' creates a blank presentation with slide design
		''' </summary>
		''' <param name="fileI">the file Info of the blank presentation</param>
		''' <param name="sli">the slide containing the slide design</param>
		''' <returns></returns>
		Friend Shared Function CreateBlankPresentationWithSlideDesign(fileI As System.IO.FileInfo, sli As Slide) As Presentation
			' Saves a copy and opens it without a window. Slides before sli are removed by always
			' deleting slide 1, and those after it by always deleting slide 2. With 10 slides and
			' sli at index 4, that is 3 deletions of slide 1 and then 6 of slide 2, leaving only
			' sli's copy.
			Dim pres = CType(sli.Parent, Presentation)

			pres.SaveCopyAs(fileI.FullName, PpSaveAsFileType.ppSaveAsDefault, MsoTriState.msoTriStateMixed)
			Dim blankPres = Engine.PowerPoint.Application.Presentations.Open(fileI.FullName,
				MsoTriState.msoFalse,
				MsoTriState.msoFalse,
				MsoTriState.msoFalse)
			For i = 1 To sli.SlideIndex - 1
				blankPres.Slides(1).Delete()
			Next
			For i = 1 To blankPres.Slides.Count - 1
				blankPres.Slides(2).Delete()
			Next
			Dim selectedSlideDesign = sli.Design
			Dim counter = 1
			' Deleting a design shifts later ones down, so counter advances only past kept
			' matches. With designs A, B (the match) and C, A is deleted, B is kept and counter
			' becomes 2, then C is deleted, and the loop stops at one design.
			With blankPres.Designs
				Do While .Count > 1
					Dim d = .Item(counter)
					If d.Name = selectedSlideDesign.Name AndAlso d.SlideMaster.Name = selectedSlideDesign.SlideMaster.Name Then
						counter += 1
					Else
						d.Delete()
					End If
				Loop
			End With
			' The last slide is removed too, so the returned presentation has no slides but keeps
			' the chosen design. The caller owns this windowless presentation and the file at
			' fileI.
			blankPres.Slides(1).Delete()
			Return blankPres
		End Function

#End Region

#Region "Break links to OLE objects"

		''' <summary>
		''' Stops at the first shape that is, or whose group contains at any depth, a linked OLE
		''' object.
		''' </summary>
		Friend Shared Function ShapesContainOleLink(shapes As List(Of Shape)) As Boolean
			For Each s In shapes
				If ShapeContainsOleLink(s) Then
					Return True
				End If
			Next
			Return False
		End Function

		Friend Shared Function ShapeContainsOleLink(shape As Shape) As Boolean
			Return ShapeIsOleObject(shape, MsoShapeType.msoLinkedOLEObject)
		End Function

		Friend Shared Function ShapeIsEmbeddedOleObject(shape As Shape) As Boolean
			Return ShapeIsOleObject(shape, MsoShapeType.msoEmbeddedOLEObject)
		End Function

		''' <summary>
		''' Checks the shape's own type, then recurses into group members. An exception while
		''' reading group items ends the search for this shape and gives False.
		''' </summary>
		Private Shared Function ShapeIsOleObject(shape As Shape, oleType As MsoShapeType) As Boolean
			If shape.Type = oleType Then
				Return True
			End If
			Try
				If shape.IsGroupShape Then
					With shape.GroupItems
						Dim count = .SaferCount
						For i = 1 To count
							If ShapeIsOleObject(.Item(i), oleType) Then
								Return True
							End If
						Next
					End With
				End If
			Catch
			End Try
			Return False
		End Function


		''' <summary>
		''' A failure anywhere is wrapped in a user message exception, and links already broken stay
		''' broken. Because groups recurse through here, an inner failure is wrapped again at each
		''' outer level.
		''' </summary>
		Friend Shared Sub BreakOleLinks(shapes As List(Of Shape))
			' breaking link of topRightShape cause hidden paste to insert object with link instead of image
			Try
				For Each s In shapes
					BreakOleLink(s)
				Next
			Catch ex As Exception
				Throw New ErrorMessageException("LorviLin failed to break the links, please try to delete them manually.", ex)
			End Try
		End Sub

		''' <summary>
		''' A linked object has its link broken in place. A non-empty group builds the indices 1 to
		''' count, so 3 members give {1, 2, 3}, takes the range of all members and recurses through
		''' BreakOleLinks.
		''' </summary>
		Private Shared Sub BreakOleLink(shape As Shape)
			If shape.Type = MsoShapeType.msoLinkedOLEObject Then
				With shape.LinkFormat
					.BreakLink()
				End With
			ElseIf shape.IsGroupShape AndAlso shape.GroupItems.SaferCount > 0 Then
				With shape.GroupItems
					Dim inGroupShapeList As IEnumerable(Of Integer) = Enumerable.Range(start:=1, count:=.SaferCount)
					BreakOleLinks(.Range(inGroupShapeList.ToArray()).ToList())
				End With
			End If
		End Sub

#End Region


		''' <param name="sh">the shape</param>
		''' <returns>the text frame of the first textbox found in the shape</returns>
		Friend Shared Function FindTextFrameInShape(sh As Shape) As TextFrame
			' Depth-first search: the shape's own frame wins, even when it holds no text. A group
			' returns the first frame found among its members in GroupItems order.
			If sh.HasTextFrame Then
				Return sh.TextFrame
			End If
			If sh.IsGroupShape Then
				For Each nextSh As Shape In sh.GroupItems
					Dim tempTextFrame As TextFrame = ToolsPpt.FindTextFrameInShape(nextSh)
					If tempTextFrame IsNot Nothing Then
						Return tempTextFrame
					End If
				Next
			Else
				Return Nothing
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Only the stacking order is copied. shNew is sent backward once for each shape above
		''' shOld's position, so with 10 shapes and shOld at position 7 it moves back 3 steps.
		''' shOld's parent must be a Slide for the cast to work.
		''' </summary>
		Friend Shared Sub CopyShapeProperties(shOld As Shape, shNew As Shape)
			If shNew Is Nothing Then
				Return
			End If
			Dim sl = CType(shOld.Parent, Slide)
			Dim shapesNumber = sl.Shapes.Count
			For i = 1 To (shapesNumber - shOld.ZOrderPosition)
				shNew.ZOrder(MsoZOrderCmd.msoSendBackward)
			Next
		End Sub

		''' <summary>
		''' Only direct members of the group are checked for a table; nested groups are not
		''' searched.
		''' </summary>
		Public Shared Function IsShapeGroupWithTable(shape As Shape) As Boolean
			If Not shape.IsGroupShape Then
				Return False
			End If

			Dim shapeList = shape.GroupItems.ToList
			Return shapeList.Any(Function(subShape As Shape)
											   Return subShape.IsTable
										   End Function)
		End Function

		''' <summary>
		''' Sets proofing language on shapes, slides and, optionally, masters and their layouts.
		''' </summary>
		Public NotInheritable Class PresentationLanguage
			Private Sub New()
			End Sub

			''' <summary>
			''' No language is rejected with a user message. A shape range takes priority over
			''' slides. Masters are changed only in the slide branch and only when the user setting
			''' allows it, and they are taken from the application's active presentation rather than
			''' pres.
			''' </summary>
			Friend Shared Sub ChangeLanguage(pres As Presentation, shR As ShapeRange, sliR As SlideRange, lang As MsoLanguageID)
				If lang = MsoLanguageID.msoLanguageIDNone Then
					Throw New ImpossibleActionMessageException(P.PleaseSelectlang)
				End If
				If Not shR Is Nothing Then
					ChangeShapesLanguage(lang, shR.ToList)
				Else
					ChangeSlidesLanguage(lang, sliR)
					If Config.LocalSettings.UserSettings.Instance.ApplyLanguageToMaster Then
						Dim pptMasters = pres.Application.ActivePresentation.MastersList(False)
						ChangeMasterSlidesLanguage(pptMasters, lang)
					End If
				End If
			End Sub

			''' <summary>
			''' A Nothing slide range does nothing; otherwise each slide's shapes go through the
			''' list overload.
			''' </summary>
			Private Shared Sub ChangeSlidesLanguage(lang As MsoLanguageID, slideRange As SlideRange)
				If slideRange Is Nothing Then
					Return
				End If
				For Each sli As Slide In slideRange
					ChangeShapesLanguage(lang, sli.Shapes.ToList)
				Next
			End Sub

			''' <summary>
			''' Covers each master's own shapes and the shapes of every custom layout under it.
			''' </summary>
			Private Shared Sub ChangeMasterSlidesLanguage(masters As List(Of Master), lang As MsoLanguageID)
				For Each m In masters
					' change language on each shape in slide
					ChangeShapesLanguage(m.Shapes, lang)
					For Each cusLayout In m.LayoutsList
						ChangeShapesLanguage(cusLayout.Shapes, lang)
					Next
				Next
			End Sub

			''' <summary>
			''' This overload sets the language on top-level shapes that have a text frame, even
			''' when the text is empty. It does not go into tables or groups.
			''' </summary>
			Private Shared Sub ChangeShapesLanguage(shapes As Shapes, lang As MsoLanguageID)
				For Each shape As Shape In shapes.ToList
					If shape.HasTextFrame = MsoTriState.msoTrue Then
						shape.TextFrame.TextRange.LanguageID = lang
					End If
				Next
			End Sub

			''' <summary>
			''' Text is changed only when it is non-empty or the shape is a placeholder, and every
			''' table cell is set. Errors inside the Try are swallowed one shape at a time. The
			''' group recursion sits outside it, so failures there propagate. Argument order tells
			''' the two overloads apart.
			''' </summary>
			Private Shared Sub ChangeShapesLanguage(lang As MsoLanguageID, ByRef shR As List(Of Shape))
				For Each sh As Shape In shR
					Dim tr As TextRange
					Dim tT As Table
					Dim tF As TextFrame
					Try
						If sh.HasTextFrame Then
							tF = sh.TextFrame
							tr = tF.TextRange
							If Not String.IsNullOrEmpty(tr.Text) OrElse sh.Type = MsoShapeType.msoPlaceholder Then
								tr.LanguageID = lang
							End If
						ElseIf sh.IsTable Then
							tT = sh.Table
							For k = 1 To tT.Rows.Count
								For l = 1 To tT.Columns.Count
									tF = tT.Cell(k, l).Shape.TextFrame
									tr = tF.TextRange
									tr.LanguageID = lang
								Next
							Next
						End If
					Catch
					End Try
					If sh.IsGroupShape Then
						For i = 1 To sh.GroupItems.SaferCount
							ChangeShapesLanguage(lang, sh.GroupItems.Range(i).ToList)
						Next
					End If
				Next
			End Sub
		End Class

		''' <summary>
		''' Image helpers for slide previews and layout thumbnails.
		''' </summary>
		Friend Class Thumbnails
			''' <summary>
			''' The copy and the clipboard read both run inside the clipboard wrapper. Any failure
			''' is logged and gives Nothing.
			''' </summary>
			Friend Shared Function SlideToImageUsingClipboard(sli As Slide) As System.Drawing.Image
				Try
					Return ClipboardWrapper.CopyPasteFunction(Of Drawing.Image)(Function()
																					sli.Copy()
																					Return Windows.Forms.Clipboard.GetImage()
																				End Function)
				Catch ex As Exception
					Log.Info("Could not generate slide preview", ex)
				End Try
				Return Nothing
			End Function

			''' <summary>
			''' Works on a temporary copy so the source presentation is left unchanged. Designs and
			''' layouts are marked preserved before all slides are deleted, so unused masters and
			''' layouts are kept. Each layout of interest gets one slide, and the slides are
			''' exported as PNG files into a temporary folder. Images come back in the order of
			''' layoutsOfInterest.
			''' </summary>
			Friend Shared Function GetLayoutsImages(presentation As Presentation, layoutsOfInterest As List(Of Microsoft.Office.Interop.PowerPoint.CustomLayout), Optional limit As Integer = 100) As List(Of Drawing.Image)
				Using tempP = TemporaryDocument.TemporaryPresentation.FromCopyOf(presentation, PpSaveAsFileType.ppSaveAsDefault)
					Dim pres = tempP.Presentation
					' The suffix is the current millisecond, between 0 and 999.
					Dim folderInfo = New DirectoryInfo(FileSystem.Temp & "\layout" & Now.Millisecond.ToString)

					Dim shapes = New List(Of System.Drawing.Rectangle())
					Try
						For Each designP In pres.DesignsList
							designP.Preserved = MsoTriState.msoTrue
						Next
						Dim layouts = pres.LayoutsList(False)
						For Each l In layouts
							l.Preserved = MsoTriState.msoTrue
						Next
						Dim presSlides = DeleteAllSlides(pres)
						Dim layoutsStringOrdered = (From layout In layoutsOfInterest Select layout.FullName).ToList
						' Single requires exactly one layout in the copy with each requested
						' FullName; no match or two matches throws.
						Dim layoutsOrdered = (From l In layoutsStringOrdered Select layouts.Single(Function(ll) l = ll.FullName)).ToList
						Dim i = 0
						For Each layout As CustomLayout In layoutsOrdered
							i += 1
							' i is incremented before the check, so at most limit minus 1 layouts
							' are rendered; the default of 100 gives 99.
							If i >= limit Then
								Exit For
							End If
							presSlides.AddSlide(i, layout)
							shapes.Add(GetPlaceholdersRectangles(layout))
						Next
						' this is the optimized version, no visible slide
						pres.SaveAs(folderInfo.FullName, PpSaveAsFileType.ppSaveAsPNG, MsoTriState.msoFalse)
					Finally
						' Marked as saved even when the export fails, so the temporary copy does
						' not ask to save on disposal.
						pres.Saved = MsoTriState.msoTrue
					End Try
					' Slide size comes from the original presentation, which the copy shares, and
					' is used to scale points to pixels.
					Dim slideSetup = presentation.PageSetup
					Dim slideWidth = slideSetup.SlideWidth
					Dim slideHeight = slideSetup.SlideHeight
					Dim images = CreateThumbnailsAndDrawShapes(folderInfo, shapes, slideWidth, slideHeight)
					folderInfo.SaferDeleteFolderAndContent
					Return images
				End Using
			End Function

			Private Shared Function CreateThumbnailsAndDrawShapes(imagesFolder As System.IO.DirectoryInfo, shapes As List(Of System.Drawing.Rectangle()), slideWidth As Single, slideHeight As Single) As List(Of System.Drawing.Image)
				Dim images = New List(Of System.Drawing.Image)
				Dim folderInfo As System.IO.FileInfo() = imagesFolder.GetFiles()
				' Files are ordered by creation time to follow slide order, and file i is paired
				' with shapes(i). The two counts must match or indexing fails.
				Dim sortedFiles = folderInfo.OrderBy(Function(f) f.CreationTimeUtc).ToArray
				For i = 0 To sortedFiles.Count - 1
					Dim f = sortedFiles(i)
					Dim placeholderRange = shapes(i)
					Using stream As System.IO.Stream = System.IO.File.OpenRead(f.FullName)
						' ResizeImage draws into a new bitmap, so the result does not depend on
						' the stream closed by Using.
						Dim b = ConvertToBitmapWithNonIndexedPixelFormat(stream)
						DrawShapes(b, placeholderRange, slideWidth, slideHeight)
						images.Add(b)
					End Using
				Next
				Return images
			End Function

			''' <summary>
			''' Shrinks to a third of the size, rounded down, so 1280 by 720 becomes 426 by 240. The
			''' new Bitmap uses a non-indexed pixel format, which Graphics.FromImage needs to draw
			''' the outlines.
			''' </summary>
			Private Shared Function ConvertToBitmapWithNonIndexedPixelFormat(stream As System.IO.Stream) As System.Drawing.Bitmap
				Dim image = System.Drawing.Image.FromStream(stream)
				Return ResizeImage(image, CInt(Math.Floor(image.Width / 3)), CInt(Math.Floor(image.Height / 3)))
			End Function

			''' <summary>
			''' The source resolution is kept, and SourceCopy overwrites pixels rather than blending
			''' them. TileFlipXY mirrors the edges during sampling to avoid faint borders. Zero
			''' width or height makes the Bitmap constructor throw. The caller owns the result, and
			''' the source image is not disposed here.
			''' </summary>
			Public Shared Function ResizeImage(image As Drawing.Image, width As Integer, height As Integer) As System.Drawing.Bitmap
				Dim destRect = New System.Drawing.Rectangle(0, 0, width, height)
				Dim destImage = New System.Drawing.Bitmap(width, height)
				destImage.SetResolution(image.HorizontalResolution, image.VerticalResolution)

				Using graphics = Drawing.Graphics.FromImage(destImage)
					graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
					graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
					graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
					graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
					graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

					Using wrapMode = New Drawing.Imaging.ImageAttributes()
						wrapMode.SetWrapMode(Drawing2D.WrapMode.TileFlipXY)
						graphics.DrawImage(image, destRect, 0, 0, image.Width, image.Height, Drawing.GraphicsUnit.Pixel, wrapMode)
					End Using
				End Using
				Return destImage
			End Function


			''' <summary>
			''' Range with Missing selects every slide. The emptied Slides collection is returned so
			''' callers can add slides to it.
			''' </summary>
			Private Shared Function DeleteAllSlides(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Microsoft.Office.Interop.PowerPoint.Slides
				Dim slides As Microsoft.Office.Interop.PowerPoint.Slides = presentation.Slides
				Dim allSlides As Microsoft.Office.Interop.PowerPoint.SlideRange = slides.Range(Reflection.Missing.Value)
				allSlides.Delete()
				Return slides
			End Function

			''' <summary>
			''' Coordinates stay in slide points and are rounded by CInt, which rounds halves to
			''' even, so 10.5 becomes 10.
			''' </summary>
			Private Shared Function GetPlaceholdersRectangles(layout As Microsoft.Office.Interop.PowerPoint.CustomLayout) As System.Drawing.Rectangle()
				Dim shapes = layout.Shapes
				Dim placeholders = layout.PlaceholdersList
				Dim placeholdersRectangles = New List(Of System.Drawing.Rectangle)
				For Each placeholder In placeholders
					placeholdersRectangles.Add(New System.Drawing.Rectangle(CInt(placeholder.Left), CInt(placeholder.Top), CInt(placeholder.Width), CInt(placeholder.Height)))
				Next
				Return placeholdersRectangles.ToArray
			End Function

			''' <summary>
			''' Points are scaled to pixels per axis. A 426-pixel-wide image of a 960-point slide
			''' gives 0.44375, so a left edge at 100 points lands at 44. Outlines are 1-pixel black
			''' dashes, 3 on and 2 off.
			''' </summary>
			Private Shared Sub DrawShapes(image As System.Drawing.Image, ByVal shapes As System.Drawing.Rectangle(), slideWidth As Double, slideHeight As Double)
				Dim widthMultiplicator = image.Width / slideWidth
				Dim heightMultiplicator = image.Height / slideHeight
				Using g = System.Drawing.Graphics.FromImage(image)
					Dim border As System.Drawing.Pen = New System.Drawing.Pen(Drawing.Color.Black, 1) With {.DashStyle = Drawing2D.DashStyle.Dash, .DashCap = Drawing2D.DashCap.Flat, .DashPattern = {3, 2}}
					For Each shape In shapes
						g.DrawRectangle(border, New System.Drawing.Rectangle(CInt(shape.X * widthMultiplicator), CInt(shape.Y * heightMultiplicator), CInt(shape.Width * widthMultiplicator), CInt(shape.Height * heightMultiplicator)))
					Next
				End Using
			End Sub
		End Class
	End Class
End Namespace
