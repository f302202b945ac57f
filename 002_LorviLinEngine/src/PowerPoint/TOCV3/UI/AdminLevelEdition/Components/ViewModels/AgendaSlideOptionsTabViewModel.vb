' Builds the admin tab for agenda slide options. The constructor creates each option view model
' from the presentation's TOC content options and an update command made by the shared factory,
' and exposes each one through a read-only property for binding. The three Boolean options share
' one command instance, the two allow-style pickers share another, and both numbering pickers
' share a third command and one choice provider. Loading the tab runs OnLoaded, which moves the
' navigator to the TOC template layout. StandardSpecificOptions is set only when IsStandardAlgo is
' true and otherwise stays Nothing.
Imports LorviLin.Engine.PowerPoint.TOCV3.Helper
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs
Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels

    Partial Public Class AgendaSlideOptionsTabViewModel : Inherits AlgoDependentAgendaOptionViewModelBase
        Implements ILoadableTabViewModel, ITabViewModelWithPresentationNavigator

        ''' <summary>
        ''' Kept for OnLoaded and returned through the navigator interface property.
        ''' </summary>
        Private ReadOnly _PresentationNavigator As PresentationNavigator
        ''' <summary>
        ''' Wraps OnLoaded and is created before any option view model, so the command exists even
        ''' if a later step throws.
        ''' </summary>
        Private ReadOnly _OnLoadedCommand As Tools.LorviLinTheme.Commands.ActionCommand

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem, updateCommandFactory As Options.ValueUpdateCommands.UpdateCommandFactory, layoutCopierViewModel As LayoutCopierViewModel, tocLayoutChoiceProvider As Options.ViewModels.AdminLevel.Choices.TocLayoutChoiceProvider, allowOptionChoiceProvider As Options.ViewModels.AdminLevel.Choices.AllowOptionChoiceProvider, presentationNavigator As PresentationNavigator)
            ' The base receives only the presentation, not the TOC item or its options.
            MyBase.New(presentationAsTocItem.Pres)
            _PresentationNavigator = presentationNavigator
            _OnLoadedCommand = New Tools.LorviLinTheme.Commands.ActionCommand(Sub() OnLoaded(), True)

            Dim tocOptions As TocContentOptions = presentationAsTocItem.tocOptions
            ' Created once and handed to all three Boolean view models below, so they update
            ' through the same command instance.
            Dim booleanUpdateCommand = updateCommandFactory.Create(Of Boolean)()
            ' Shared by the subsection-title and slide-title pickers further down.
            Dim booleanChoiceUpdateCommand = updateCommandFactory.Create(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean))()
            ' Shared by the section and appendix numbering pickers.
            Dim numberingTypeUpdateCommand = updateCommandFactory.Create(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of TOCV3.Options.NumberingTypes.INumberingType))()

            _ShowSectionNumberViewModel = New Options.ViewModels.AdminLevel.AgendaSlide.ShowSectionNumberViewModel(booleanUpdateCommand, tocOptions)
            _ShowSlideIndexViewModel = New Options.ViewModels.AdminLevel.AgendaSlide.ShowSlideIndexViewModel(booleanUpdateCommand, tocOptions)
            _DisplayUnNumberedSections = New Options.ViewModels.AdminLevel.AgendaSlide.DisplayUnnumberedSectionsInAgendaSlideViewModel(booleanUpdateCommand, tocOptions)

            ' Every numbering type is offered, as the factory builds it.
            Dim numberingTypeFactory = Tools.NinjectHelpers.NinjectKernel.Get(Of TOCV3.Options.NumberingTypes.NumberingTypeFactory)()
            ' Enum.GetValues returns the values sorted by their underlying number, so the choices
            ' appear in that order, one INumberingType per value the factory creates.
            Dim numberingTypes = [Enum].GetValues(GetType(NumberingOptions.NumberingTypes)).Cast(Of NumberingOptions.NumberingTypes)().
                Select(AddressOf numberingTypeFactory.Create).ToList()
            ' One provider serves both numbering pickers, so both offer the same list of types.
            Dim numberingTypeChoiceProvider = New Options.ViewModels.AdminLevel.Choices.NumberingTypeChoiceProvider(numberingTypes)
            ' Must be built before the appendix picker, which receives this instance.
            _SelectSectionNumberingTypeViewModel = New Options.ViewModels.AdminLevel.AgendaSlide.SelectSectionNumberingTypeViewModel(numberingTypeUpdateCommand, numberingTypeChoiceProvider, tocOptions)
            ' The appendix numbering follows the section numbering it must differ from.
            _SelectAppendixSubsectionNumberingTypeViewModel = New Options.ViewModels.AdminLevel.AgendaSlide.SelectAppendixSubsectionNumberingTypeViewModel(numberingTypeUpdateCommand, numberingTypeChoiceProvider, tocOptions, _SelectSectionNumberingTypeViewModel)

            ' Unlike the shared commands above, this picker gets its own update command and a new
            ' choice provider.
            _SelectAgendaOnTwoColumnsViewModel = New Options.ViewModels.AdminLevel.AgendaSlide.SelectAgendaOnTwoColumnsViewModel(
                updateCommandFactory.Create(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Options.ViewModels.AdminLevel.Choices.AgendaOnTwoColumnsChoiceValue))(),
                New Options.ViewModels.AdminLevel.Choices.AgendaOnTwoColumnsChoiceProvider(), tocOptions)
            ' The caller's allowOptionChoiceProvider is shared with the slide-title picker on the
            ' next line.
            _SelectSubsectionTitlesDisplayedViewModel = New Options.ViewModels.AdminLevel.AgendaSlide.SelectSubsectionTitlesDisplayedViewModel(booleanChoiceUpdateCommand, allowOptionChoiceProvider, tocOptions)
            _SelectSlideTitlesDisplayedViewModel = New Options.ViewModels.AdminLevel.AgendaSlide.SelectSlideTitlesDisplayedViewModel(booleanChoiceUpdateCommand, allowOptionChoiceProvider, tocOptions)

            ' The title gets a String update command of its own.
            _SetAgendaSlideTitleViewModel = New UI.Options.ViewModels.AdminLevel.AgendaSlide.SetAgendaSlideTitleViewModel(updateCommandFactory.Create(Of String)(), tocOptions)
            ' The layout picker takes the whole TOC item rather than its options, together with
            ' the caller's layout provider.
            _SelectAgendaSlideLayoutViewModel = New UI.Options.ViewModels.AdminLevel.AgendaSlide.SelectAgendaSlideLayoutViewModel(
                presentationAsTocItem, updateCommandFactory.Create(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Tools.UI.WPF.Layout.LayoutViewModel))(), tocLayoutChoiceProvider)

            ' The layout copier is offered with the standard algorithm only.
            If IsStandardAlgo Then
                _StandardSpecificOptions = New AlgoSpecificOptions.StandardSpecificAgendaSlideOptions(layoutCopierViewModel)
            End If
        End Sub

        ''' <summary>
        ''' Returns the navigator passed to the constructor; OnLoaded reaches it through this
        ''' property.
        ''' </summary>
        Public ReadOnly Property PresentationNavigator As PresentationNavigator Implements ITabViewModelWithPresentationNavigator.PresentationNavigator
            Get
                Return _PresentationNavigator
            End Get
        End Property
        ''' <summary>
        ''' These auto-properties are assigned only in the constructor, through their backing
        ''' fields.
        ''' </summary>
        Public ReadOnly Property ShowSectionNumberViewModel As Options.ViewModels.ITocOptionViewModel(Of Boolean)
        Public ReadOnly Property ShowSlideIndexViewModel As Options.ViewModels.ITocOptionViewModel(Of Boolean)
        Public ReadOnly Property SelectSectionNumberingTypeViewModel As Options.ViewModels.ITocOptionViewModel(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of TOCV3.Options.NumberingTypes.INumberingType))

        Public ReadOnly Property SelectAppendixSubsectionNumberingTypeViewModel As Options.ViewModels.ITocOptionViewModel(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of TOCV3.Options.NumberingTypes.INumberingType))

        Public ReadOnly Property SelectAgendaOnTwoColumnsViewModel As Options.ViewModels.ITocOptionViewModel(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Options.ViewModels.AdminLevel.Choices.AgendaOnTwoColumnsChoiceValue))

        Public ReadOnly Property SelectSubsectionTitlesDisplayedViewModel As Options.ViewModels.ITocOptionViewModel(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean))

        Public ReadOnly Property SelectSlideTitlesDisplayedViewModel As Options.ViewModels.ITocOptionViewModel(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean))

        Public ReadOnly Property DisplayUnNumberedSections As Options.ViewModels.ITocOptionViewModel(Of Boolean)

        Public ReadOnly Property SetAgendaSlideTitleViewModel As UI.Options.ViewModels.AdminLevel.AgendaSlide.SetAgendaSlideTitleViewModel

        Public ReadOnly Property SelectAgendaSlideLayoutViewModel As UI.Options.ViewModels.AdminLevel.AgendaSlide.SelectAgendaSlideLayoutViewModel

        ''' <summary>
        ''' Nothing unless the standard algorithm is active when the tab is built.
        ''' </summary>
        Public ReadOnly Property StandardSpecificOptions As AlgoSpecificOptions.StandardSpecificAgendaSlideOptions

        ''' <summary>
        ''' Runs through OnLoadedCommand and shows the layout used for the TOC template.
        ''' </summary>
        Private Sub OnLoaded()
            PresentationNavigator.GoToTocLayout(TocTemplateShape.TemplateUseType.Toc)
        End Sub

#Region "Interface"

        ''' <summary>
        ''' Localized title shown on the tab.
        ''' </summary>
        Public ReadOnly Property Header As String Implements ILoadableTabViewModel.Header
            Get
                Return Common.Language.Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Title
            End Get
        End Property

        ''' <summary>
        ''' The tab supplies an empty icon key.
        ''' </summary>
        Public ReadOnly Property IconKey As String Implements ILoadableTabViewModel.IconKey
            Get
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Returns the instance built in the constructor, so each read gives the same command.
        ''' </summary>
        Public ReadOnly Property OnLoadedCommand As System.Windows.Input.ICommand Implements Tools.LorviLinTheme.Tabs.ILoadableTabViewModel.OnLoadedCommand
            Get
                Return _OnLoadedCommand
            End Get
        End Property

#End Region

    End Class
End Namespace
