' Builds the view model for the section-options tab of agenda editing. The constructor creates
' four typed update commands from the factory. It wires some of them into the layout selector and
' the divider-title view model, and the rest into exactly one algorithm-specific option set.
' IsStandardAlgo picks that set, and the property for the other set stays Nothing. Both option
' view models read the same TocContentOptions taken from the presentation. When the tab loads, it
' tells the presentation navigator to show the section divider layout.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.UI.WPF.Layout
Imports LorviLin.Engine.PowerPoint.TOCV3.Helper
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels.AlgoSpecificOptions
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports System.Windows.Input
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
    Public Class SectionOptionsTabViewModel
        Inherits AlgoDependentAgendaOptionViewModelBase
        Implements ILoadableTabViewModel
        Implements ITabViewModelWithPresentationNavigator

#Region "Constructors"

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem, updateCommandFactory As UpdateCommandFactory, layoutCopierViewModel As LayoutCopierViewModel, tocLayoutChoiceProvider As Choices.TocLayoutChoiceProvider, allowOptionChoiceProvider As Choices.AllowOptionChoiceProvider, presentationNavigator As PresentationNavigator)
            ' The base receives the presentation; IsStandardAlgo, tested below, comes from the
            ' base.
            MyBase.New(presentationAsTocItem.Pres)

            ' Assigned first so the load command, which reads the property only when it runs,
            ' finds it set.
            _PresentationNavigator = presentationNavigator

            '============================= create commands =========================================
            Dim addOrDeleteSectionCommand As IValueUpdateCommand(Of Boolean) = updateCommandFactory.Create(Of Boolean)()
            Dim allowOptionChoiceCommand As IValueUpdateCommand(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean)) = updateCommandFactory.Create(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean))()
            Dim selectSectionSlideLayoutCommand As IValueUpdateCommand(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of LayoutViewModel)) = updateCommandFactory.Create(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of LayoutViewModel))()
            Dim setSectionDividerTitleCommand As IValueUpdateCommand(Of String) = updateCommandFactory.Create(Of String)()
            _SelectSectionLayoutViewModel = New Options.ViewModels.AdminLevel.Section.SelectSectionLayoutViewModel(presentationAsTocItem, selectSectionSlideLayoutCommand, tocLayoutChoiceProvider)
            ' Read once here and shared by the divider-title view model and whichever
            ' algorithm-specific options are created.
            Dim optionsFromPresentation As TocContentOptions = presentationAsTocItem.tocOptions
            _SetSectionDividerTitleViewModel = New Options.ViewModels.AdminLevel.Section.SetSectionDividerTitleViewModel(setSectionDividerTitleCommand, optionsFromPresentation)

            ' Exactly one of the two option fields is assigned. Bindings to the other one see
            ' Nothing.
            If IsStandardAlgo Then
                _StandardSpecificOptions = New AlgoSpecificOptions.StandardSpecificSectionOptions(optionsFromPresentation, addOrDeleteSectionCommand, allowOptionChoiceCommand, allowOptionChoiceProvider, layoutCopierViewModel)
            Else
                ' This receives the same setSectionDividerTitleCommand as the divider-title view
                ' model, so title edits from either one go through one command.
                _ScriptedShapesSpecificSectionOptions = New AlgoSpecificOptions.ScriptedShapesSpecificSectionOptions(optionsFromPresentation, addOrDeleteSectionCommand, setSectionDividerTitleCommand)
            End If
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Localized tab title.
        ''' </summary>
        Public ReadOnly Property Header As String Implements ITabViewModel.Header
            Get
                Return Messages.PowerPoint.Toc.EditAgenda.SectionOptions.Title
            End Get
        End Property

        Private ReadOnly _PresentationNavigator As PresentationNavigator
        Public ReadOnly Property PresentationNavigator As PresentationNavigator Implements ITabViewModelWithPresentationNavigator.PresentationNavigator
            Get
                Return _PresentationNavigator
            End Get
        End Property

        Private ReadOnly _SelectSectionLayoutViewModel As Options.ViewModels.AdminLevel.Section.SelectSectionLayoutViewModel
        Public ReadOnly Property SelectSectionLayoutViewModel As Options.ViewModels.AdminLevel.Section.SelectSectionLayoutViewModel
            Get
                Return _SelectSectionLayoutViewModel
            End Get
        End Property

        Private ReadOnly _SetSectionDividerTitleViewModel As Options.ViewModels.AdminLevel.Section.SetSectionDividerTitleViewModel
        Public ReadOnly Property SetSectionDividerTitleViewModel As Options.ViewModels.AdminLevel.Section.SetSectionDividerTitleViewModel
            Get
                Return _SetSectionDividerTitleViewModel
            End Get
        End Property

        Private ReadOnly _StandardSpecificOptions As AlgoSpecificOptions.StandardSpecificSectionOptions
        Public ReadOnly Property StandardSpecificOptions As AlgoSpecificOptions.StandardSpecificSectionOptions
            Get
                Return _StandardSpecificOptions
            End Get
        End Property

        Private ReadOnly _ScriptedShapesSpecificSectionOptions As AlgoSpecificOptions.ScriptedShapesSpecificSectionOptions
        Public ReadOnly Property ScriptedShapesSpecificSectionOptions As AlgoSpecificOptions.ScriptedShapesSpecificSectionOptions
            Get
                Return _ScriptedShapesSpecificSectionOptions
            End Get
        End Property

        ''' <summary>
        ''' No icon key is supplied for this tab.
        ''' </summary>
        Public ReadOnly Property IconKey As String Implements ITabViewModel.IconKey
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' The lambda reads PresentationNavigator when the command runs, not when the field is
        ''' initialized, so it uses the navigator set in the constructor.
        ''' </summary>
        Private ReadOnly _OnLoadedCommand As ICommand = New ActionCommand(
            Sub()
                PresentationNavigator.GoToTocLayout(TocTemplateShape.TemplateUseType.SectionDivider)
            End Sub, True, "ActionCommand")
        Public ReadOnly Property OnLoadedCommand As ICommand Implements ILoadableTabViewModel.OnLoadedCommand
            Get
                Return _OnLoadedCommand
            End Get
        End Property

#End Region

    End Class
End Namespace
