' Builds the agenda wizard's object graph for the active presentation and shows it as a modal
' dialog. The TOC item provider comes from the Ninject kernel and presets are loaded. The design
' applier view model, built from these, is wrapped by the wizard view model, which the window
' receives.
Imports Microsoft.Office.Interop
Imports Ninject
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Tools

Namespace PowerPoint.TOCV3.UI.AgendaWizard
    Public Class AgendaWizardService
        Implements IAgendaWizardService
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application, eventDispatcher As IEventDispatcher)
            _application = application
            _eventDispatcher = eventDispatcher
        End Sub

        Public Sub OpenAgendaWizard() Implements IAgendaWizardService.OpenAgendaWizard
            Dim presentationAsTocItemProvider = NinjectHelpers.NinjectKernel.Get(Of IPresentationAsTocItemProvider)()
            Dim presentationAsTocItem = presentationAsTocItemProvider.GetPresentationAsTocItem(_application.ActivePresentation)
            Dim presetsRetriever = New AgendaPresetsRetriever()
            Dim presets = presetsRetriever.GetAgendaPresets(Nothing)
            ' The open-presentations retriever gets the active presentation from the TOC item
            ' together with the application.
            Dim openPresentationsRetriever = New OpenPresentationsRetriever(presentationAsTocItem.Pres, _application)
            Dim agendaDesignApplierViewModel = New AgendaDesignApplierViewModel(presets, openPresentationsRetriever, _application, presentationAsTocItemProvider)
            Dim agendaWizardViewModel = New AgendaWizardViewModel(agendaDesignApplierViewModel, _eventDispatcher)
            Dim agendaWizardWindow = New AgendaWizardWindow(agendaWizardViewModel)

            ' Blocks until the dialog closes; Nothing is passed as the owner argument.
            agendaWizardWindow.SaferShowDialogWithOwner(Nothing)


        End Sub
    End Class
End Namespace
