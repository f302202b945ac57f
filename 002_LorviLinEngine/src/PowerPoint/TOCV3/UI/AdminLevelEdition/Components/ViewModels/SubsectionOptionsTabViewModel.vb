' Builds the admin tab for subsection options. The constructor takes the TOC item and its content
' options from the controller. It creates the layout, subsections-have-slides and title view
' models, then builds one algorithm-specific options object chosen by IsStandardAlgo. The
' subsections-have-slides choice updates through a nested chain of wrappers built by
' GetSubsectionDividersVisibilityUpdateCommand; the other options use commands straight from the
' factory. Loading the tab moves the navigator to the subsection divider layout. Exactly one of
' StandardSpecificOptions and ScriptedShapesSpecificSubsectionOptions is set; the other stays
' Nothing.
Imports LorviLin.Engine.PowerPoint.TOCV3.Helper
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels

    Public Class SubsectionOptionsTabViewModel : Inherits AlgoDependentAgendaOptionViewModelBase
        Implements ILoadableTabViewModel, ITabViewModelWithPresentationNavigator

#Region " Attributes "

        ''' <summary>
        ''' This initializer runs before the constructor body, but the lambda reads
        ''' PresentationNavigator only when the command executes, and by then _PresentationNavigator
        ''' has been assigned.
        ''' </summary>
        Private ReadOnly _OnLoadedCommand As Tools.LorviLinTheme.Commands.ActionCommand =
            New Tools.LorviLinTheme.Commands.ActionCommand(Sub() PresentationNavigator.GoToTocLayout(TocTemplateShape.TemplateUseType.SubSectionDivider), True, "ActionCommand")
        Private ReadOnly _PresentationNavigator As PresentationNavigator

#End Region

#Region " Properties "

        ''' <summary>
        ''' Returns the navigator passed to the constructor; the loaded command reads it through
        ''' here.
        ''' </summary>
        Public ReadOnly Property PresentationNavigator As PresentationNavigator Implements ITabViewModelWithPresentationNavigator.PresentationNavigator
            Get
                Return _PresentationNavigator
            End Get
        End Property

        Public ReadOnly Property SelectSubsectionLayoutViewModel As UI.Options.ViewModels.AdminLevel.Subsection.SelectSubsectionLayoutViewModel

        Public ReadOnly Property SelectSubSectionsHaveSlidesViewModel As UI.Options.ViewModels.AdminLevel.Subsection.SelectSubsectionsHaveSlidesViewModel

        Public ReadOnly Property SetSubsectionSlideTitleViewModel As UI.Options.ViewModels.AdminLevel.SetSubsectionSlideTitleViewModel

        ''' <summary>
        ''' Set only when the standard algorithm is active.
        ''' </summary>
        Public ReadOnly Property StandardSpecificOptions As AlgoSpecificOptions.StandardSpecificSubsectionOptions

        ''' <summary>
        ''' Set only when the algorithm is not the standard one.
        ''' </summary>
        Public ReadOnly Property ScriptedShapesSpecificSubsectionOptions As AlgoSpecificOptions.ScriptedShapesSpecificSubsectionOptions

#End Region

#Region " Constructor "

        Public Sub New(tocController As TocController,
                       updateCommandFactory As UI.Options.ValueUpdateCommands.UpdateCommandFactory,
                       layoutCopierViewModel As Components.ViewModels.LayoutCopierViewModel,
                       layoutChoiceProvider As UI.Options.ViewModels.AdminLevel.Choices.TocLayoutChoiceProvider,
                       allowOptionChoiceProvider As UI.Options.ViewModels.AdminLevel.Choices.AllowOptionChoiceProvider,
                       presentationNavigator As PresentationNavigator)
            ' tocController.Toc supplies the presentation for the base here and serves as the TOC
            ' item below.
            MyBase.New(tocController.Toc.Pres)
            _PresentationNavigator = presentationNavigator

            Dim presentationAsTocItem As IPresentationAsTocItem = tocController.Toc
            Dim contentOptions As TocContentOptions = presentationAsTocItem.tocOptions

            ' Called without parentheses; VB still invokes the generic Create method.
            Dim selectLayoutCommand = updateCommandFactory.Create(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Tools.UI.WPF.Layout.LayoutViewModel))
            ' Unlike the factory commands, this one nests the plain value update inside the
            ' divider-visibility, hard-refresh, save and tree-building wrappers.
            Dim subsectionDividers As UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean)) =
             GetSubsectionDividersVisibilityUpdateCommand(tocController,
                                                         presentationAsTocItem)
            _SelectSubsectionLayoutViewModel =
                New UI.Options.ViewModels.AdminLevel.Subsection.SelectSubsectionLayoutViewModel(presentationAsTocItem, selectLayoutCommand, layoutChoiceProvider)

            ' Gets a new AllowOptionChoiceProvider rather than the allowOptionChoiceProvider
            ' parameter, which goes only to the standard options below.
            _SelectSubSectionsHaveSlidesViewModel =
                New UI.Options.ViewModels.AdminLevel.Subsection.SelectSubsectionsHaveSlidesViewModel(subsectionDividers, New UI.Options.ViewModels.AdminLevel.Choices.AllowOptionChoiceProvider, contentOptions)

            ' The scripted-shapes options below receive this same instance, so both edit the title
            ' through one command.
            Dim setSectionTitleCommand = updateCommandFactory.Create(Of String)
            _SetSubsectionSlideTitleViewModel =
                New UI.Options.ViewModels.AdminLevel.SetSubsectionSlideTitleViewModel(setSectionTitleCommand, contentOptions)

            ' Passed only to the standard options.
            Dim selectSubsectionsHaveSlidesUpdateCommand =
                updateCommandFactory.Create(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean))
            ' Handed to whichever algorithm-specific object is built.
            Dim selectSubsectionSlideTitleUpdateCommand = updateCommandFactory.Create(Of Boolean)
            ' IsStandardAlgo decides which of the two algorithm-specific properties is filled.
            If IsStandardAlgo Then
                _StandardSpecificOptions =
                    New AlgoSpecificOptions.StandardSpecificSubsectionOptions(contentOptions,
                                                                              selectSubsectionSlideTitleUpdateCommand,
                                                                              selectSubsectionsHaveSlidesUpdateCommand,
                                                                              allowOptionChoiceProvider, layoutCopierViewModel)
            Else
                _ScriptedShapesSpecificSubsectionOptions =
                    New AlgoSpecificOptions.ScriptedShapesSpecificSubsectionOptions(contentOptions,
                                                                             selectSubsectionSlideTitleUpdateCommand,
                                                                             setSectionTitleCommand)
            End If
        End Sub

        ''' <summary>
        ''' Nests five commands. SimpleValueUpdate is innermost, wrapped by
        ''' WithSubsectionDividersVisibilityUpdate with the controller, then WithHardRefreshMarking
        ''' and WithSave with the TOC item. WithTocTreeBuildingBefore with the controller is
        ''' outermost, so a caller always reaches that one first.
        ''' </summary>
        Private Shared Function GetSubsectionDividersVisibilityUpdateCommand(tocController As TocController, presentationAsTocItem As IPresentationAsTocItem) _
         As UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean))
            Return New UI.Options.ValueUpdateCommands.WithTocTreeBuildingBefore(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean)) _
            (New UI.Options.ValueUpdateCommands.WithSave(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean)) _
            (New UI.Options.ValueUpdateCommands.WithHardRefreshMarking(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean)) _
            (New WithSubsectionDividersVisibilityUpdate(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean)) _
            (New UI.Options.ValueUpdateCommands.SimpleValueUpdate(Of Options.ViewModels.AdminLevel.Choices.ITocOptionChoice(Of Boolean)),
            tocController),
            presentationAsTocItem),
            presentationAsTocItem),
            tocController)
        End Function

#End Region

#Region " Interface "

        ''' <summary>
        ''' Localized title shown on the tab.
        ''' </summary>
        Public ReadOnly Property Header As String Implements ILoadableTabViewModel.Header
            Get
                Return Common.Language.Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.Title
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
        ''' Returns the command created by the field initializer.
        ''' </summary>
        Public ReadOnly Property OnLoadedCommand As System.Windows.Input.ICommand Implements Tools.LorviLinTheme.Tabs.ILoadableTabViewModel.OnLoadedCommand
            Get
                Return _OnLoadedCommand
            End Get
        End Property

#End Region

    End Class

End Namespace
