' Builds and opens the two task panes shown around slide migration: a success pane and a
' conversion-tools pane. When a migration report is given, the conversion-tools pane gets a
' layout-conversion view model first. That view model maps each distinct layout of the source
' slides to a preferred target layout in the destination presentation. A recoloring view model is
' always added after it, with three colour replacement panels (fill, outline, font) that share one
' cached presentation-colours source and one theme-colours cache. A single asynchronous refresh of
' the shared cache is started once all three panels exist.
Imports System.Drawing
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorApplier
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers
Imports LorviLin.Engine.PowerPoint.ConversionTools.LayoutsConversionTool
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool
Imports LorviLin.Engine.PowerPoint.Helpers.OpenXml
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters.DifferentPresentations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters.OperationStrategies
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Config
Imports LorviLin.Common.Language
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelectedProviders
Imports LorviLin.Engine.PowerPoint.ConversionTools.Success
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters

Namespace PowerPoint.ConversionTools

    ''' <summary>
    ''' Entry point for the conversion-tools and success panes; it holds only injected dependencies
    ''' and creates every view model afresh on each call.
    ''' </summary>
    Public Class ConversionToolsService
        Implements IConversionToolsService


        ''' <summary>
        ''' The two replacers are handed unchanged to each colour replacement panel, one for the
        ''' current selection and one for whole slides.
        ''' </summary>
        Private ReadOnly _selectionColorReplacer As ISelectionColorReplacer
        Private ReadOnly _slidesColorReplacer As ISlidesColorReplacer
        ''' <summary>
        ''' Used to find open presentations by full name and to read the active presentation for
        ''' recolouring.
        ''' </summary>
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

        Public Sub New(selectionColorReplacer As ISelectionColorReplacer, slidesColorReplacer As ISlidesColorReplacer, application As Microsoft.Office.Interop.PowerPoint.Application)
            _selectionColorReplacer = selectionColorReplacer
            _slidesColorReplacer = slidesColorReplacer
            _application = application
        End Sub


        ''' <summary>
        ''' Open the success Pane
        ''' </summary>
        ''' <param name="report"></param>
        Public Sub OpenSuccessPane(Optional report As MigrationBetweenPresentationsReport = Nothing) Implements IConversionToolsService.OpenSuccessPane
            ' The view model receives this service and the report; without a report, SlidesCount
            ' is left as SuccessViewModel sets it.
            Dim vm = New SuccessViewModel(Me, report)

            If report IsNot Nothing Then
                ' The count is taken from the destination slide IDs recorded in the report, not
                ' from the presentation itself.
                vm.SlidesCount = report.DestinationSlidesID.Count()
            End If

            Success.SuccessPaneHostForm.ShowPane(vm)
        End Sub

        ''' <summary>
        ''' Open the conversion tool pane if needed
        ''' </summary>
        ''' <param name="report">Optional parameter can be set to restart slide conversion based on a report</param>
        Public Sub OpenConversionTools(Optional report As MigrationBetweenPresentationsReport = Nothing) Implements IConversionToolsService.OpenConversionTools
            ' GetViewModels is an iterator, so no view model is built on this line; building, and
            ' any exception it throws, happens when the sequence is enumerated, and again on each
            ' further enumeration.
            Dim viewModels = GetViewModels(report)

            Dim vm = New ConversionToolsViewModel(viewModels)

            ConversionToolsPaneHostForm.ShowPane(vm)
        End Sub

        Private Function BuildLayoutConversionViewModel(report As MigrationBetweenPresentationsReport) As IConversionToolsViewModel
            ' Raises ErrorMessageException when the destination presentation is not found among
            ' open presentations.
            Dim destinationPresentation As Presentation = GetPresentationOrThrow(report.DestinationFullName)
            Dim customLayouts = destinationPresentation.LayoutsList(False)
            ' The source presentation must also be open; otherwise First inside
            ' GetSlidesFromSlidesID throws InvalidOperationException.
            Dim sourceSlides = GetSlidesFromSlidesID(_application, report.SourceFullName, report.SourceSlidesID)

            ' get target layout
            Dim layoutConversionPreferenceRepository = New SerializedLayoutConversionPreferenceRepository
            ' Agenda slides and section or subsection dividers are skipped; each remaining slide
            ' yields one LayoutModel, so layouts repeat when slides share them.
            Dim sourceAndTargetLayouts = sourceSlides.OfType(Of Slide).Where(Function(slide) Not slide.IsAgendaSlideOrSectionOrSubsectionDivider()).Select(Function(slide) New LayoutModel(slide.CustomLayout))
            ' Duplicates are removed by full name, so five slides on two layouts give two models;
            ' ToList fixes the list so the conversion models and the preview loader see the same
            ' entries in the same order.
            Dim sourceLayouts = sourceAndTargetLayouts.DistinctBy(Function(sourceLayout) sourceLayout.FullName).ToList()

            Dim conversionModels As List(Of LayoutConversionModel) = sourceLayouts.Select(Function(sourceLayout)
                                                                                              ' Every source layout must have a preferred target
                                                                                              ' in the destination's layout list, or
                                                                                              ' GetTargetLayout throws.
                                                                                              Dim targetLayout = GetTargetLayout(sourceLayout, customLayouts, layoutConversionPreferenceRepository)
                                                                                              Return New LayoutConversionModel(sourceLayout, targetLayout)
                                                                                          End Function
                                                                                         ).ToList()
            ' Previews come from the source presentation that the report resolves through the
            ' destination's application.
            Dim previewLoader = CreatePreviewLoader(report.GetSourcePresentation(destinationPresentation.Application), sourceLayouts)
            ' The re-runner combines the destination, the original report, a sequence provider
            ' decorated over the serialized one, and a factory that matches layouts by weighted
            ' distance.
            Dim slideConverterReRunner As New SlideConverterReRunner(destinationPresentation, report, New SlideConverterPlusOperationSequenceProviderDecorator(New SerializedMigrationOperationSequenceProvider), New SlideConverterFactory(New MigrationOperationFactory(New ParagraphStyleConversionFactory, New LayoutMatchingByWeightedDistance)))

            ' The same preference repository used for the initial mapping is passed on, together
            ' with the conversion models, previews and re-runner.
            Dim layoutAdjustmentsService As New LayoutAdjustmentsService(destinationPresentation, conversionModels, previewLoader, slideConverterReRunner, layoutConversionPreferenceRepository)

            Return New LayoutsConversionViewModel(layoutAdjustmentsService)
        End Function

        ''' <summary>
        ''' Get the PowerPoint Presentation
        ''' </summary>
        ''' <remarks>Throw an exception when no presentation to migrate is found</remarks>
        Private Function GetPresentationOrThrow(presentationName As String) As Presentation

            ' Matching is an exact comparison of FullName against the name stored in the report.
            Dim presentationToMigrate = _application.PresentationsWithWindow(False).FirstOrDefault(Function(pres) pres.FullName = presentationName)

            If presentationToMigrate Is Nothing Then
                Throw New ErrorMessageException(Messages.PowerPoint.SlideConverter.NoPresentationFound)
            End If

            Return presentationToMigrate
        End Function

        ''' <summary>
        ''' Get the Slide to convert
        ''' </summary>
        Private Shared Function GetSlidesFromSlidesID(app As Microsoft.Office.Interop.PowerPoint.Application, presFullName As String, slideIds As Integer()) As List(Of Slide)
            Dim sourcepresentationWindows = app.PresentationsWithWindow(True)
            ' First throws InvalidOperationException when no presentation has the given full name.
            Dim sourcePresentation = sourcepresentationWindows.First(Function(pres) pres.FullName = presFullName)

            ' Slides keep the presentation's order rather than the order of slideIds, and IDs with
            ' no matching slide are dropped without error.
            Return sourcePresentation.SlideList().Where(Function(s) slideIds.Contains(s.SlideID)).ToList()
        End Function

        Private Shared Function GetTargetLayout(sourceLayout As LayoutModel, targetLayouts As List(Of CustomLayout), layoutConversionPreferenceRepository As SerializedLayoutConversionPreferenceRepository) As LayoutModel
            ' The repository is queried for each candidate layout; if the preferred name matches
            ' none of the target layouts, First throws InvalidOperationException.
            Dim tagetLayout = targetLayouts.First(Function(destination) destination.FullName = layoutConversionPreferenceRepository.GetPreferedTargetLayoutFullName(sourceLayout.FullName))

            Return New LayoutModel(tagetLayout)
        End Function


        Private Shared Function CreatePreviewLoader(presentation As Presentation, layouts As List(Of LayoutModel)) As LayoutsPreviewLoader
            ' The result keeps the length and order of layouts, and an entry is Nothing where
            ' FindCustomLayoutOrNothing finds no custom layout in the presentation.
            Dim targetCustomLayouts = layouts.Select(Function(layout) layout.FindCustomLayoutOrNothing(presentation)).ToList()

            Return New LayoutsPreviewLoader(presentation, targetCustomLayouts)
        End Function


        Private Function CreateColorReplacementPanelViewModels() As IEnumerable(Of ColorReplacementPanelViewModel)
            Dim presentation = _application.ActivePresentation
            ' Colours are read from the active presentation at the moment the pane is opened.
            Dim presentationColorsProvider = New PresentationColorsProvider(presentation, New OpenXmlClipboardRetriever)

            ' One cache is shared by the four projections below, so a single update serves fill,
            ' font, outline and custom colours.
            Dim cachedPresentationColors As ICached(Of PresentationColors) = New CachedColorsPresentation(presentationColorsProvider)

            Dim cachedFillPresentationsColors = New SpecificCachedColors(cachedPresentationColors, Function(presentationColors) presentationColors.FillColors)
            Dim cachedFontPresentationColors = New SpecificCachedColors(cachedPresentationColors, Function(presentationColors) presentationColors.FontColors)
            Dim cachedOutlinePresentationColors = New SpecificCachedColors(cachedPresentationColors, Function(presentationColors) presentationColors.OutlineColors)
            Dim cachedCustomPresentationColors = New SpecificCachedColors(cachedPresentationColors, Function(presentationColors) presentationColors.CustomColors)
            ' Theme colours come from a separate provider that leaves out the hyperlink colour,
            ' and they have their own cache.
            Dim cachedThemePresentationColors = New ThemeCachedColors(New PresentationThemeColorsProviderWithoutHyperLinkColor(_application.ActivePresentation))

            Dim colorApplierFactory = New ColorApplierFactory

            ' Each panel gets its own trackable action factory, while all three share one
            ' ColorApplierFactory and the same custom and theme caches as destination sources.
            Dim result = New List(Of ColorReplacementPanelViewModel) From {
                BuildColorReplacementPanelViewModel(New TrackableFillColorReplacementActionFactory(colorApplierFactory), Messages.PowerPoint.RecoloringTool.Fill, cachedFillPresentationsColors, cachedCustomPresentationColors, cachedThemePresentationColors),
                BuildColorReplacementPanelViewModel(New TrackableOutlineColorReplacementActionFactory(colorApplierFactory), Messages.PowerPoint.RecoloringTool.Outline, cachedOutlinePresentationColors, cachedCustomPresentationColors, cachedThemePresentationColors),
                BuildColorReplacementPanelViewModel(New TrackableFontColorReplacementActionFactory(colorApplierFactory), Messages.PowerPoint.RecoloringTool.Font, cachedFontPresentationColors, cachedCustomPresentationColors, cachedThemePresentationColors)
            }


            ' The refresh is started only after every panel is wired to the shared cache, and its
            ' task is not awaited, so this method returns before the colours are loaded.
            cachedPresentationColors.UpdateAsync()


            Return result

        End Function

        Private Function BuildColorReplacementPanelViewModel(trackableFillColorReplacementActionFactory As ITrackableColorReplacementActionFactory, title As String, cachedColorsSource As ICachedColors, customCachedColors As ICachedColors, themeCachedColors As ICachedColors) As ColorReplacementPanelViewModel

            ' The source picker offers only the colours projected for this panel's kind, such as
            ' fill colours for the fill panel.
            Dim providerColorPickerViewModel = New ColorPickerViewModel({New ColorsProviderToNotifyColorSelectedProviderAdapter(cachedColorsSource)})
            Dim destinationColorPickerViewModel = New ColorPickerViewModel(CreateDestinationNotifyColorSelectedProviders(customCachedColors, themeCachedColors))
            ' Local user settings are read from the shared singleton instance.
            Return New ColorReplacementPanelViewModel(_selectionColorReplacer, _slidesColorReplacer, trackableFillColorReplacementActionFactory, title, providerColorPickerViewModel, destinationColorPickerViewModel, _application, LocalSettings.UserSettings.Instance)
        End Function

        Private Iterator Function GetViewModels(report As MigrationBetweenPresentationsReport) As IEnumerable(Of IConversionToolsViewModel)

            ' The layout-conversion view model comes first and exists only when a report is given.
            If report IsNot Nothing Then
                Yield BuildLayoutConversionViewModel(report)
            End If

            ' The recoloring view model is yielded in every case, with a scope panel that also
            ' reads the user settings.
            Yield New RecoloringToolViewModel(CreateColorReplacementPanelViewModels, New ScopePanelViewModel(LocalSettings.UserSettings.Instance))

        End Function

        ''' <summary>
        ''' Destination pickers list theme colours first, with variations from ColorVariator, and
        ''' custom presentation colours second.
        ''' </summary>
        Private Shared Iterator Function CreateDestinationNotifyColorSelectedProviders(customCachedColors As ICachedColors, themeCachedColors As ICachedColors) As IEnumerable(Of INotifyColorSelectedProvider)
            Yield New ThemeColorsProviderToNotifyColorSelectedProviderAdapter(themeCachedColors, New ColorVariator)
            Yield New CustomColorsProviderToNotifyColorSelectedProviderAdapter(customCachedColors)
        End Function
    End Class

End Namespace
