' Builds the view models for the presentation options pane, yielding the agenda, footers and
' footnote tabs in that order. The constructor resolves the active presentation and its TOC
' controller once, and every tab built afterwards works against them. The agenda tab contains
' second-level tabs. The display options tab is always present. Admin, preview or integrator users
' also get slide, section, subsection, appendix, reminder and advanced tabs, each wrapped with the
' shared preview view model, plus a template tab. Tab selection events drive the preview: footers
' and footnote hide it, while display options and template send its closing command.
Imports LorviLin.Engine.Tools.UI.WPF.Layout
Imports LorviLin.Engine.PowerPoint.TOCV3.Helper
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.Helpers
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.UserLevelEdition
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs

Namespace PowerPoint.TOCV3.UI
    Public Class AgendaTabsBuilder

        Private ReadOnly _presentationWrapper As PresentationWrapper
        Private ReadOnly _agendaPreviewViewModel As AgendaPreviewViewModel
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation

        ''' <summary>
        ''' Controller of the presentation that was active at construction. The agenda, footers and
        ''' admin tabs read its Toc, options and footer wrapper, so tabs from one builder share the
        ''' same TOC state.
        ''' </summary>
        Private ReadOnly _tocController As TocController

        Public Sub New(presentationWrapper As PresentationWrapper, agendaPreviewViewModel As AgendaPreviewViewModel, application As Microsoft.Office.Interop.PowerPoint.Application)
            _presentationWrapper = presentationWrapper
            _agendaPreviewViewModel = agendaPreviewViewModel
            _application = application
            ' Cached here. Later tabs keep using this presentation even if another one becomes
            ' active.
            _activePresentation = _application.TryGetActivePresentation()
            _tocController = TocControllerProvider.GetActiveController(_activePresentation)
        End Sub

        Private Function BuildAgendaTabViewModel() As IPresentationOptionsTabViewModel
            Dim secondLevelTabsViewModels = GetAgendaSecondLevelTabsViewModels()
            Return New AgendaTabViewModel(_activePresentation, _tocController, secondLevelTabsViewModels)
        End Function

        Private Function BuildFootnoteTabViewmodel() As IPresentationOptionsTabViewModel
            Dim footnoteTabViewModel = New FootnoteTabViewModel(_application)
            ' The footnote tab is not wrapped with the preview, so selecting it hides the preview.
            AddHandler footnoteTabViewModel.Selected, Sub() _agendaPreviewViewModel.HidePreviewCommand.Execute(Nothing)
            Return footnoteTabViewModel

        End Function

        Private Function BuildFootersTabViewModel() As FootersTabViewModel
            Dim footerWrapper As FooterWrapper = _tocController.CurrentFooterWrapper
            ' This factory is separate from the one created for the admin tabs, though both wrap
            ' the same Toc.
            Dim tocOptionUpdateCommandFactory As UpdateCommandFactory = New UpdateCommandFactory(_tocController.Toc)
            Dim footerOptionsBlockViewModel As FooterOptionsBlockViewModel = New FooterOptionsBlockViewModel(_tocController.Toc, footerWrapper, tocOptionUpdateCommandFactory)
            Dim footersTabViewModel = New FootersTabViewModel(footerOptionsBlockViewModel)

            AddHandler footersTabViewModel.Selected, Sub() _agendaPreviewViewModel.HidePreviewCommand.Execute(Nothing)

            Return footersTabViewModel
        End Function

        ''' <summary>
        ''' Lazy iterator. Each enumeration builds new view models and attaches new handlers, so
        ''' enumerating twice produces duplicate tabs and subscriptions.
        ''' </summary>
        Public Iterator Function GetPresentationOptionsTabViewModels() As IEnumerable(Of IPresentationOptionsTabViewModel)
            Yield BuildAgendaTabViewModel()
            Yield BuildFootersTabViewModel()
            Yield BuildFootnoteTabViewmodel()
        End Function

        Private Iterator Function GetAgendaSecondLevelTabsViewModels() As IEnumerable(Of ILoadableTabViewModel)
            Dim displayOptionsTab = New AgendaDisplayOptionsTabViewModel(_tocController)
            Yield displayOptionsTab

            ' For other users the agenda tab holds only the display options tab, and no selection
            ' handler is attached to it.
            If OptionSystem.IsAdminWithPreviewOrIntegrator Then
                ' The Lazy defers reading every non-TOC layout until a choice provider first asks
                ' for it. All tabs share this one provider, so the scan runs at most once.
                Dim allLayouts = New Lazy(Of List(Of LayoutViewModel))(Function() LayoutHelper.GetAllNonTocLayoutViewModels(_activePresentation))
                Dim tocLayoutChoiceProvider As TocLayoutChoiceProvider = New TocLayoutChoiceProvider(allLayouts)
                Dim allowOptionChoiceProvider As AllowOptionChoiceProvider = New AllowOptionChoiceProvider()
                Dim presentationAsTocItem As IPresentationAsTocItem = _tocController.Toc
                Dim tocOptionUpdateCommandFactory As UpdateCommandFactory = New UpdateCommandFactory(presentationAsTocItem)
                Dim tocOptions As TocContentOptions = presentationAsTocItem.tocOptions

                Dim textVariableInserterViewModel As TextVariableInserterViewModel = New TextVariableInserterViewModel(_application)
                Dim layoutCopierViewModel As LayoutCopierViewModel = New LayoutCopierViewModel(_presentationWrapper)

                Dim presentationNavigator As PresentationNavigator = New PresentationNavigator(_application, _activePresentation)

                ' In admin mode, returning to the display options tab closes the preview opened by
                ' the wrapped tabs below.
                AddHandler displayOptionsTab.Selected, Sub() _agendaPreviewViewModel.OnClosingCommand.Execute(Nothing)

                ' Each TabWithPreview pairs an options tab with the same preview view model, so
                ' only one preview exists across these tabs.
                Yield New TabWithPreview(
                    New AgendaSlideOptionsTabViewModel(presentationAsTocItem, tocOptionUpdateCommandFactory, layoutCopierViewModel, tocLayoutChoiceProvider, allowOptionChoiceProvider, presentationNavigator),
                    _agendaPreviewViewModel)
                Yield New TabWithPreview(
                    New SectionOptionsTabViewModel(presentationAsTocItem, tocOptionUpdateCommandFactory, layoutCopierViewModel, tocLayoutChoiceProvider, allowOptionChoiceProvider, presentationNavigator),
                    _agendaPreviewViewModel)
                Yield New TabWithPreview(
                    New SubsectionOptionsTabViewModel(_tocController, tocOptionUpdateCommandFactory, layoutCopierViewModel, tocLayoutChoiceProvider, allowOptionChoiceProvider, presentationNavigator),
                    _agendaPreviewViewModel)
                Yield New TabWithPreview(
                    New AppendixOptionsTabViewModel(presentationAsTocItem, tocOptionUpdateCommandFactory, tocLayoutChoiceProvider),
                    _agendaPreviewViewModel)
                Yield New TabWithPreview(
                    New ReminderOptionsTabViewModel(tocOptions, _activePresentation, tocOptionUpdateCommandFactory, textVariableInserterViewModel, presentationNavigator),
                    _agendaPreviewViewModel)
                Yield New TabWithPreview(
                    New AdvancedOptionsTabViewModel(tocOptions, _activePresentation, tocOptionUpdateCommandFactory),
                    _agendaPreviewViewModel)

                Dim agendaPresetsRetriever As AgendaPresetsRetriever = New AgendaPresetsRetriever()
                ' Presets are filtered by the controller's current TOC algorithm.
                Dim previewableAgendaDesignSourceViewModels = agendaPresetsRetriever.GetAgendaPresets(_tocController.TocAlgo)
                ' Uses the Toc's own presentation as the one to exclude, and the engine-wide
                ' application rather than the injected one.
                Dim openPresentationsRetriever As OpenPresentationsRetriever = New OpenPresentationsRetriever(presentationAsTocItem.Pres, Engine.PowerPoint.Application)

                Dim templateOptionsTabViewModel As TemplateOptionsTabViewModel = New TemplateOptionsTabViewModel(
                    previewableAgendaDesignSourceViewModels, openPresentationsRetriever,
                    NinjectKernel.Get(Of IPresentationAsTocItemProvider)())

                ' A reload request from the template tab goes to a shared handler on the host
                ' form.
                AddHandler templateOptionsTabViewModel.PaneReloadNeeded, AddressOf PresentationOptionsPaneHostForm.OnPaneReloadNeeded
                AddHandler templateOptionsTabViewModel.Selected, Sub() _agendaPreviewViewModel.OnClosingCommand.Execute(Nothing)

                Yield templateOptionsTabViewModel

            End If
        End Function

    End Class
End Namespace
