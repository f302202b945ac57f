' Backs the reminders tab. It keeps the presentation navigator and text variable inserter it is
' given, and builds a selector for content layouts that show neither breadcrumb nor reminder,
' bound to the TOC options and to a list-of-layouts update command from the factory. Loading the
' tab migrates option shapes and then moves the view to the reminder TOC layout, and a further
' command opens the breadcrumbs support article.
Imports System.Windows.Input
Imports LorviLin.Common.Config
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
	Public Class ReminderOptionsTabViewModel
		Implements ILoadableTabViewModel, ITabViewModelWithPresentationNavigator

		Public ReadOnly Property PresentationNavigator As PowerPoint.TOCV3.Helper.PresentationNavigator Implements ITabViewModelWithPresentationNavigator.PresentationNavigator
		Public ReadOnly Property TextVariableInserterViewModel As TextVariableInserterViewModel
		Public ReadOnly Property SelectContentLayoutsWithNoBreadcrumbNorReminderViewModel As SelectContentLayoutsWithNoBreadcrumbNorReminderViewModel

		Public Sub New(tocOptions As TocContentOptions, presentation As Presentation, updateCommandFactory As UpdateCommandFactory, textVariableInserterViewModel As TextVariableInserterViewModel, presentationNavigator As Helper.PresentationNavigator)
			Me.PresentationNavigator = presentationNavigator
			' The factory is asked for a command typed to List(Of CustomLayout), which is handed
			' to the layout selector below.
			Dim updateCustomLayoutsCommand = updateCommandFactory.Create(Of List(Of CustomLayout))()
			Me.TextVariableInserterViewModel = textVariableInserterViewModel
			Me.SelectContentLayoutsWithNoBreadcrumbNorReminderViewModel = New SelectContentLayoutsWithNoBreadcrumbNorReminderViewModel(presentation, updateCustomLayoutsCommand, tocOptions)
		End Sub

		Public ReadOnly Property Header As String Implements ILoadableTabViewModel.Header
			Get
				Return Messages.PowerPoint.Toc.EditAgenda.ReminderOptions.Title
			End Get
		End Property

		Public ReadOnly Property IconKey As String Implements ILoadableTabViewModel.IconKey
			Get
				Return "FocusTab"
			End Get
		End Property

		''' <summary>
		''' The lambda reads both properties only when it runs, after the constructor has set them,
		''' and the migration finishes before the navigation starts.
		''' </summary>
		Public ReadOnly Property OnLoadedCommand As ICommand = New ActionCommand(Sub()
																																		Me.SelectContentLayoutsWithNoBreadcrumbNorReminderViewModel.MigrateLorviLinOptionsShapes()
																																		Me.PresentationNavigator.GoToTocLayout(TocTemplateShape.TemplateUseType.Reminder)
																																	End Sub, True, "Load Reminders Tab") Implements ILoadableTabViewModel.OnLoadedCommand

		Public ReadOnly Property OpenSupportSiteBreadcrumbsArticleCommand As ICommand = New ActionCommand(Sub()
																											   ' Process.Start with an address string opens it
																											   ' through the shell's default handler.
																											   Process.Start(EndPoints.LorviLinSupportBreadcrumbsAddress)
																										   End Sub, True, "Open Breadcrumbs support article")

	End Class
End Namespace
