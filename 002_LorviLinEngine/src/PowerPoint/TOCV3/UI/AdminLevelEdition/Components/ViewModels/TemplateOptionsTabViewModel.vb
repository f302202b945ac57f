' Backs the template options tab, which applies agenda designs through an
' AgendaDesignApplierViewModel built from the given presets, open-presentation retriever and
' presentation provider, plus the engine's PowerPoint application. Loading the tab raises Selected
' and then refreshes the list of open presentations. A DesignApplied event from the applier is
' passed on as PaneReloadNeeded.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AgendaWizard
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
	Public Class TemplateOptionsTabViewModel
		Implements ILoadableTabViewModel
		Public Event PaneReloadNeeded()
		Public Event Selected()
		''' <summary>
		''' RaiseEvent runs the Selected handlers synchronously, so they finish before the open
		''' presentations are reloaded.
		''' </summary>
		Public ReadOnly Property OnLoadedCommand As System.Windows.Input.ICommand = New ActionCommand(Sub()
																																		RaiseEvent Selected()
																																		Me.AgendaDesignApplierViewModel.LoadOpenPresentations()
																																	End Sub, True, "ActionCommand") Implements ILoadableTabViewModel.OnLoadedCommand

		Public ReadOnly Property Header As String Implements ILoadableTabViewModel.Header
			Get
				Return Messages.PowerPoint.Toc.EditAgenda.TemplateOptions.Title
			End Get
		End Property

		Public ReadOnly Property IconKey As String Implements ILoadableTabViewModel.IconKey
			Get
				Return "TemplateOptions"
			End Get
		End Property

		Public ReadOnly Property AgendaDesignApplierViewModel As TOCV3.UI.AgendaWizard.AgendaDesignApplierViewModel

		Public Sub New(presets As List(Of PreviewableAgendaDesignSourceViewModel), openPresentationRetriever As OpenPresentationsRetriever, presentationAsTocItemProvider As TOCV3.IPresentationAsTocItemProvider)
			Me.AgendaDesignApplierViewModel = New TOCV3.UI.AgendaWizard.AgendaDesignApplierViewModel(presets, openPresentationRetriever, Engine.PowerPoint.Application, presentationAsTocItemProvider)
			AddHandler Me.AgendaDesignApplierViewModel.DesignApplied, AddressOf Me.OnDesignApplied
		End Sub

		''' <summary>
		''' Relays the applier's notice so the owner can reload the pane.
		''' </summary>
		Private Sub OnDesignApplied()
			RaiseEvent PaneReloadNeeded()
		End Sub
	End Class
End Namespace
