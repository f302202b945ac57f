' Builds the appendix tab from two child view models: one holds a Boolean choice between the
' section layout and a specific layout, and the other picks the appendix layout. Each child gets
' an update command that the shared factory creates for its own choice type. The first child's
' LayoutChanged event drives the second, so changing the choice updates the layout picker. Loading
' the tab does nothing.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Appendix
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
	Public Class AppendixOptionsTabViewModel
		Implements ILoadableTabViewModel

		Public Property SectionOrSpecificLayoutForAppendixViewModel As SectionOrSpecificLayoutForAppendixViewModel
		Public Property SelectAppendixLayoutViewModel As SelectAppendixLayoutViewModel

		Sub New(presentationAsTocItem As IPresentationAsTocItem,
				updateCommandFactory As UpdateCommandFactory,
				layoutChoiceProvider As TocLayoutChoiceProvider)
			Dim updateTocOptionChoiceCommand = updateCommandFactory.Create(Of ITocOptionChoice(Of Layout.LayoutViewModel))()
			Dim updateBooleanOptionCoiceCommand = updateCommandFactory.Create(Of ITocOptionChoice(Of [Boolean]))()
			Me.SectionOrSpecificLayoutForAppendixViewModel = New SectionOrSpecificLayoutForAppendixViewModel(updateBooleanOptionCoiceCommand,
						New SectionOrSpecificLayoutForAppendixProvider(), presentationAsTocItem.tocOptions)

			Me.SelectAppendixLayoutViewModel = New SelectAppendixLayoutViewModel(presentationAsTocItem,
						updateTocOptionChoiceCommand,
						layoutChoiceProvider)

			' AddressOf binds to the SelectAppendixLayoutViewModel instance present at this
			' moment, so both children must be built first. If that property were replaced later,
			' events would still go to the old instance.
			AddHandler Me.SectionOrSpecificLayoutForAppendixViewModel.LayoutChanged, AddressOf Me.SelectAppendixLayoutViewModel.OnLayoutChanged
		End Sub

		Public ReadOnly Property Header As String Implements ILoadableTabViewModel.Header
			Get
				Return Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.Title
			End Get
		End Property

		Public ReadOnly Property IconKey As String Implements ILoadableTabViewModel.IconKey
			Get
				Return "AgendaAppendix"
			End Get
		End Property

		''' <summary>
		''' A no-op, kept because the tab interface requires a load command.
		''' </summary>
		Public ReadOnly Property OnLoadedCommand As System.Windows.Input.ICommand = New ActionCommand(Sub()
																																		End Sub, True, "ActionCommand") Implements ILoadableTabViewModel.OnLoadedCommand
	End Class
End Namespace
