' Replaces the guides of the current layout or slide master with a grid built from the horizontal
' and vertical settings. InsertGuides chooses master or slide handling from the active pane's view
' type. Each path finds a guide collection, removes every guide in it, then adds margin and gutter
' guides. Collections are reached through late-bound wrappers, so a missing member during copy or
' removal is logged rather than thrown.
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports System.Linq
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Studio.InsertGuides
Public Class GuidesFacade
	Private ReadOnly _horizontalGridSettings As GridDimensions
	Private ReadOnly _verticalGridSettings As GridDimensions

	Public Sub New(horizontalGridSettings As GridDimensions, verticalGridSettings As GridDimensions)
		_horizontalGridSettings = horizontalGridSettings
		_verticalGridSettings = verticalGridSettings
	End Sub

	Public Sub InsertGuides()
		Dim activePresentation = Engine.PowerPoint.Application.ActivePresentation

		Dim activeWindow = activePresentation.TryGetActiveWindow
		If activeWindow Is Nothing Then Return

		Dim viewType = activeWindow.ActivePane.ViewType
		Select Case viewType
			Case MsPowerPoint.PpViewType.ppViewMasterThumbnails, MsPowerPoint.PpViewType.ppViewSlideMaster
				InsertInMasterView(activePresentation, activeWindow.View)
			Case MsPowerPoint.PpViewType.ppViewNotesPage, MsPowerPoint.PpViewType.ppViewOutline, MsPowerPoint.PpViewType.ppViewSlide, MsPowerPoint.PpViewType.ppViewSlideSorter, MsPowerPoint.PpViewType.ppViewThumbnails
				InsertInSlideView()
			Case Else
				Throw New InvalidEnumArgumentException
		End Select
	End Sub

	Private Sub InsertInSlideView()
		' In normal views the guides go on the layout behind the selected slide, not on the slide
		' itself.
		Dim activeLayout As LayoutLikeObject = GetLayoutOfActiveSlide()

		Dim guides = activeLayout.Guides
		TryRemoveGuides(guides)

		AddGuides(guides, activeLayout.Width, activeLayout.Height)
	End Sub

	Private Shared Function GetLayoutOfActiveSlide() As LayoutLikeObject
		Dim selectedSlides = Tools.ToolsPpt.GetActiveSlidesOrNothing(Engine.PowerPoint.Application)
		' Only a single selected slide is accepted; with two or more, the user gets the
		' one-slide-only message.
		If selectedSlides.Count > 1 Then _
			Throw New ErrorMessageException(Messages.Instance.Studio.OneSlideOnly)

		Dim activeSlide = selectedSlides(1)
		Dim activeLayout = New LayoutLikeObject(activeSlide.CustomLayout)
		Return activeLayout
	End Function

	Private Sub InsertInMasterView(presentation As MsPowerPoint.Presentation, view As MsPowerPoint.View)
		Dim uniqueLayouts As List(Of MsPowerPoint.CustomLayout) = presentation.LayoutsList(False)
		Dim slide = New LayoutLikeObject(view.Slide)
		Dim master = slide.SlideMaster
		Dim masterObject As New MasterLikeObject(master)

		' An item whose name matches no layout is treated as the slide master itself.
		Dim isMasterWithoutLayout = Not uniqueLayouts.Select(Function(l) l.Name).Contains(slide.Name)
		If isMasterWithoutLayout Then
			Dim guides As New GuidesLikeObject(masterObject.Guides)
			TryRemoveGuides(guides)
			AddGuides(guides, master.Width, master.Height)
		Else
			' Matching on the master as well excludes same-named layouts under other masters;
			' Single throws if zero or several remain.
			Dim layout = New LayoutLikeObject(uniqueLayouts.Single(Function(l) l.Name = slide.Name AndAlso l.Design.SlideMaster Is master))
			Dim guides As GuidesLikeObject = layout.Guides
			TryRemoveGuides(guides)
			AddGuides(guides, layout.Width, layout.Height)
		End If

	End Sub

	Private Sub AddGuides(guides As GuidesLikeObject, width As Double, height As Double)
		' The horizontal settings divide the width and so produce vertical guides; the vertical
		' settings divide the height into horizontal guides.
		AddGuide(guides, width, _horizontalGridSettings, PpGuideOrientation.PpVerticalGuide)
		AddGuide(guides, height, _verticalGridSettings, PpGuideOrientation.PpHorizontalGuide)
	End Sub

	Private Shared Sub AddGuide(guides As GuidesLikeObject, totalSize As Double, settings As GridDimensions, orientation As PpGuideOrientation)
		' A zone count of zero or less adds no guides at all, not even margins.
		If settings.ZonesNumber < 1 Then Return

		DrawMargins(guides, totalSize, settings, orientation)

		' Example: size 960, margins 40 and 40, 3 zones and gutter 20 give 2 gaps, 880 usable
		' points and zones of (880 - 40) / 3 = 280. Guides then fall at 40, 320, 340, 620, 640 and
		' 920.
		Dim gapsNumber = settings.ZonesNumber - 1
		Dim sizeWithoutMargin = totalSize - settings.FirstMargin - settings.LastMargin
		Dim theoricZoneSize = (sizeWithoutMargin - gapsNumber * settings.GutterSize)
		Dim zoneSize = theoricZoneSize / settings.ZonesNumber
		Dim nextZoneStart = zoneSize + settings.FirstMargin

		' A negative first zone end means the margins and gutters are larger than the available
		' size.
		If nextZoneStart < 0 Then _
			Throw New ErrorMessageException("Impossible to draw guides outside the layout. Your parameters may be incompatible.")

		' Each gap adds a pair of guides, one at a zone's end and one a gutter later; the last
		' zone ends at the second margin guide.
		For i = 1 To gapsNumber
			guides.Add(orientation, nextZoneStart)
			nextZoneStart += settings.GutterSize
			guides.Add(orientation, nextZoneStart)
			nextZoneStart += zoneSize
		Next
	End Sub

	Private Shared Sub DrawMargins(guides As GuidesLikeObject, totalSize As Double, settings As GridDimensions, orientation As PpGuideOrientation)
		guides.Add(orientation, settings.FirstMargin)
		guides.Add(orientation, totalSize - settings.LastMargin)
	End Sub

	Friend Shared Sub TryCopyGuides(sourceGuides As GuidesLikeObject, destinationGuides As GuidesLikeObject)
		Try
			For i = 1 To sourceGuides.Count
				Dim guide As GuideLikeObject = sourceGuides.Item(i)
				destinationGuides.Add(guide.Orientation, guide.Position)
			Next
		Catch ex As MissingMemberException
			Log.Info("Could not copy guides")
		End Try
	End Sub

	Friend Shared Sub TryRemoveGuides(guides As GuidesLikeObject)
		Try
			' Deleting from the end keeps the indexes of guides not yet visited stable.
			For i = guides.Count To 1 Step -1
				Dim guide = guides(i)
				guide.Delete()
			Next
		Catch ex As MissingMemberException
			Log.Info("Could not remove guides")
		End Try
	End Sub
End Class
End Namespace
