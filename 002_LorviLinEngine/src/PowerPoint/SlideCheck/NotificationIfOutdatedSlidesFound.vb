' Checks the presentation for outdated slides. If any are found, it shows a toaster over the
' active window and tracks that display. The toaster's button records a stats action and then
' starts the engine's slide check. Exceptions inside the check are handed to the engine's
' exception handler under this class's name instead of propagating.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeWindow
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.SlideCheck
	Public Class NotificationIfOutdatedSlidesFound
		Implements IUserNotifyingCheck

		Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
		Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation

		Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application, presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
			_application = application
			_presentation = presentation
		End Sub

		Public Sub CheckAndNotifyUser() Implements IUserNotifyingCheck.CheckAndNotifyUser
			' Created before the Try, so a failure while reading the active window is not caught
			' below.
			Dim window As New PowerpointWindow(_application.ActiveWindow)
			Try
				Dim hasOutdatedSlides As Boolean = PowerpointToolbox.SlideCheck.SlideCheckProcessor.HasOutdatedSlides(_presentation)
				If hasOutdatedSlides Then
					Dim title = ""
					Dim message As String = Messages.PowerPoint.SlideCheck.OutdatedSlidesFound
					Dim buttonLabel As String = Messages.PowerPoint.SlideCheck.CheckPresentation
					' Runs only when the button is clicked, tracking the click before it starts
					' the slide check.
					Dim onButtonClick = Sub()
											StatsTracker.TrackSingleAction(LorviLinActions.PPTCheckPresentationFromToaster)
											Engine.PowerPoint.SlideCheck()
										End Sub    'Run Lorvilin slide check on click
					Dim viewmodel As New ToasterWithButtonViewModel(title, message, buttonLabel, onButtonClick)
					Dim toasterDisplayer = NinjectKernel.Get(Of IToasterDisplayer)()
					toasterDisplayer.Display(viewmodel, window)
					StatsTracker.TrackSingleAction(LorviLinActions.PPTDisplayOutdatedSlidesOrDecksToaster)
				End If
			Catch ex As Exception
				CType(Engine.PowerPoint, IEngine).HandleException(ex, "NotificationIfOutdatedSlidesFound", False, Nothing)
			End Try
		End Sub
	End Class
End Namespace
