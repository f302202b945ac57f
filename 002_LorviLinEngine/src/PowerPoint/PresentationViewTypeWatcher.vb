' Watches the PowerPoint application and raises PresentationViewTypeChanged when the active
' presentation's view type differs from the last one recorded for it. Selection changes and slide
' show starts both trigger a comparison. The first comparison for a presentation only records its
' view type, and later ones raise the event and store the new type. Closing a presentation drops
' its entry, so if it is reopened, its first check again raises nothing.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Namespace PowerPoint

	Public Class PresentationViewTypeWatcher
		Implements IPresentationViewTypeWatcher

		Private WithEvents _application As Microsoft.Office.Interop.PowerPoint.Application
		''' <summary>
		''' Last view type seen for each presentation, keyed by FullName. An entry is added on the
		''' first check, updated after each raised change and removed on close.
		''' </summary>
		Private ReadOnly _trackedPresentationsViewType As Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.PpViewType) = New Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.PpViewType)


		Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application)
			_application = application

		End Sub


		'''<summary>
		''' Event triggered when a change in presentation view type has been detected.
		'''</summary>
		Public Event PresentationViewTypeChanged As PresentationViewTypeChangedEventHandler Implements IPresentationViewTypeWatcher.PresentationViewTypeChanged

		Public Delegate Sub PresentationViewTypeChangedEventHandler(presentation As Microsoft.Office.Interop.PowerPoint.Presentation,
																	from As Microsoft.Office.Interop.PowerPoint.PpViewType,
																	[to] As Microsoft.Office.Interop.PowerPoint.PpViewType)


#Region "IPresentationViewTypeWatcher"

		Public Function GetActualViewType(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Microsoft.Office.Interop.PowerPoint.PpViewType _
			Implements IPresentationViewTypeWatcher.GetActualViewType
			Try
				' If reading the first window throws for any reason, ppViewNone is returned, and
				' that value is tracked like any other view type.
				Return presentation.Windows(1).ActualViewType()
			Catch
				Return Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNone
			End Try

		End Function

#End Region

#Region "Application Events"

		''' <summary>
		''' The selection itself is ignored; the event only gives a moment to compare the view type.
		''' </summary>
		Private Sub OnWindowSelectionChange(sel As Microsoft.Office.Interop.PowerPoint.Selection) Handles _application.WindowSelectionChange
			TrackViewTypeChange()
		End Sub


		Private Sub OnSlideShowBegin(wn As Microsoft.Office.Interop.PowerPoint.SlideShowWindow) Handles _application.SlideShowBegin
			TrackViewTypeChange()
		End Sub


#End Region

		Private Sub TrackViewTypeChange()
			Try
				' With no active presentation, nothing is recorded or raised.
				Dim activePresentation = _application.TryGetActivePresentation()
				If activePresentation Is Nothing Then Return
				Dim currentViewType = GetActualViewType(activePresentation)
				TrackViewTypeChange(activePresentation, currentViewType)
			Catch ex As Exception
				' Errors are logged and not rethrown, so an application event handler never passes
				' an exception back to PowerPoint.
				Log.Error($"An exception was raised in method {NameOf(TrackViewTypeChange)}.", ex, NameOf(TrackViewTypeChange))
			End Try


		End Sub

		Private Sub TrackViewTypeChange(activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation,
										currentViewType As Microsoft.Office.Interop.PowerPoint.PpViewType)
			Dim key As String = GetKey(activePresentation)
			If key Is Nothing Then Return

			' Example: the first check stores ppViewNormal with no event. A later check that finds
			' ppViewSlideSorter raises (presentation, ppViewNormal, ppViewSlideSorter) and then
			' stores ppViewSlideSorter. A repeated check with the same type returns early.
			If Not _trackedPresentationsViewType.ContainsKey(key) Then
				_trackedPresentationsViewType.Add(key, currentViewType)
			Else
				Dim previousViewType = _trackedPresentationsViewType.Item(key)
				If previousViewType = currentViewType Then Return
				RaiseEvent PresentationViewTypeChanged(activePresentation, previousViewType, currentViewType)
				' The dictionary is updated after the event is raised, so handlers still find the
				' previous type stored.
				_trackedPresentationsViewType(key) = currentViewType
			End If

		End Sub

		Private Sub StopTracking(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) Handles _application.PresentationClose
			_trackedPresentationsViewType.Remove(GetKey(presentation))
		End Sub

		Private Shared Function GetKey(activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As String
			' Two presentations with the same full name would share one entry.
			Return activePresentation.FullName
		End Function
	End Class

End Namespace
