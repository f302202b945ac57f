' Builds the view model behind the advanced options tab of the agenda editor, with one child view
' model per option: manual vertical spacing before sections, subsections and slides, and custom
' text or a leading zero around section, subsection and slide numbers. The constructor asks the
' factory for one update command per value type. It passes the same command instance to every
' child of that type, together with the shared TocContentOptions, so all children edit one options
' object. Options for the standard algorithm are built only when the base class reports that
' algorithm. Header, IconKey and OnLoadedCommand let a tab host present it through
' ILoadableTabViewModel.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.CustomNumbering
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels.AlgoSpecificOptions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
''' <summary>
''' The algorithm check comes from the base class, which receives the presentation, and a tab host
''' presents this class through ILoadableTabViewModel.
''' </summary>
Public Class AdvancedOptionsTabViewModel
    Inherits AlgoDependentAgendaOptionViewModelBase
    Implements ILoadableTabViewModel

    Public ReadOnly Property SetAgendaSlideSpaceBeforeSections As SetAgendaSlideSpaceBeforeSections
    Public ReadOnly Property SetAgendaSlideSpaceBeforeSubsections As SetAgendaSlideSpaceBeforeSubsections
    Public ReadOnly Property SetAgendaSlideSpaceBeforeSlides As SetAgendaSlideSpaceBeforeSlides
    Public ReadOnly Property UseAgendaSlideManualVerticalSpacing As UseAgendaSlideManualVerticalSpacing

    Public ReadOnly Property SetTextBeforeSectionNumberViewModel As Options.ViewModels.AdminLevel.Advanced.CustomNumbering.SetTextBeforeSectionNumberViewModel
    Public ReadOnly Property SetZeroBeforeSectionNumberViewModel As SetZeroBeforeSectionNumberViewModel
    Public ReadOnly Property SetTextAfterSectionNumberViewModel As SetTextAfterSectionNumberViewModel

    Public ReadOnly Property SetTextBeforeSubsectionNumberViewModel As SetTextBeforeSubsectionNumberViewModel
    Public ReadOnly Property SetTextBeforeSubsectionTitleViewModel As SetTextBeforeSubsectionTitleViewModel
    Public ReadOnly Property SetTextAfterSubsectionNumberViewModel As SetTextAfterSubsectionNumberViewModel

    Public ReadOnly Property SetTextBeforeSlideNumberViewModel As SetTextBeforeSlideNumberViewModel

    ''' <summary>
    ''' Stays Nothing unless the standard algorithm is active when the constructor runs, so any
    ''' binding or caller must handle a null value.
    ''' </summary>
    Public ReadOnly Property StandardSpecificOptions As StandardSpecificAdvancedOptions

    Public Sub New(tocOptions As PowerpointToolbox.TOCV3.TocContentOptions, presentation As Microsoft.Office.Interop.PowerPoint.Presentation, updateCommandFactory As UpdateCommandFactory)
        ' The base constructor takes only the presentation and runs first, before IsStandardAlgo
        ' is read further down.
        MyBase.New(presentation)

        ' One command per value type is created here, and the same instance is handed to every
        ' child of that type; the Integer command is used only by the standard-specific options.
        Dim boolValueUpdateCmd As IValueUpdateCommand(Of Boolean) = updateCommandFactory.Create(Of Boolean)
        Dim singleValueUpdateCmd As IValueUpdateCommand(Of Single) = updateCommandFactory.Create(Of Single)
        Dim intValueUpdateCmd As IValueUpdateCommand(Of Integer) = updateCommandFactory.Create(Of Integer)
        Dim stringValueUpdateCmd As IValueUpdateCommand(Of String) = updateCommandFactory.Create(Of String)

        _UseAgendaSlideManualVerticalSpacing = New UseAgendaSlideManualVerticalSpacing(boolValueUpdateCmd, tocOptions)
        _SetAgendaSlideSpaceBeforeSections = New SetAgendaSlideSpaceBeforeSections(singleValueUpdateCmd, tocOptions)
        _SetAgendaSlideSpaceBeforeSubsections = New SetAgendaSlideSpaceBeforeSubsections(singleValueUpdateCmd, tocOptions)
        _SetAgendaSlideSpaceBeforeSlides = New SetAgendaSlideSpaceBeforeSlides(singleValueUpdateCmd, tocOptions)

        ' The custom numbering children for sections, subsections and slides all share the string
        ' command and read and write the same tocOptions instance.
        _SetTextBeforeSectionNumberViewModel = New Options.ViewModels.AdminLevel.Advanced.CustomNumbering.SetTextBeforeSectionNumberViewModel(stringValueUpdateCmd, tocOptions)
        _SetZeroBeforeSectionNumberViewModel = New SetZeroBeforeSectionNumberViewModel(boolValueUpdateCmd, tocOptions)
        _SetTextAfterSectionNumberViewModel = New SetTextAfterSectionNumberViewModel(stringValueUpdateCmd, tocOptions)

        _SetTextBeforeSubsectionTitleViewModel = New SetTextBeforeSubsectionTitleViewModel(stringValueUpdateCmd, tocOptions)
        _SetTextBeforeSubsectionNumberViewModel = New SetTextBeforeSubsectionNumberViewModel(stringValueUpdateCmd, tocOptions)
        _SetTextAfterSubsectionNumberViewModel = New SetTextAfterSubsectionNumberViewModel(stringValueUpdateCmd, tocOptions)


        _SetTextBeforeSlideNumberViewModel = New SetTextBeforeSlideNumberViewModel(stringValueUpdateCmd, tocOptions)


        ' When this is false, intValueUpdateCmd is left unused and this tab has no
        ' standard-specific options.
        If IsStandardAlgo Then
            _StandardSpecificOptions = New StandardSpecificAdvancedOptions(tocOptions,
                                                                           boolValueUpdateCmd,
                                                                           singleValueUpdateCmd,
                                                                           intValueUpdateCmd)
        End If
    End Sub

    Public ReadOnly Property Header As String Implements ILoadableTabViewModel.Header
        Get
            ' The tab header comes from the localized message resources.
            Return Global.LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Title
        End Get
    End Property

    Public ReadOnly Property IconKey As String Implements ILoadableTabViewModel.IconKey
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' The load command runs an empty action, so showing the tab triggers no extra work; the
    ''' property initializer builds it once per instance.
    ''' </summary>
    Public ReadOnly Property OnLoadedCommand As ICommand = New ActionCommand(Sub()

                                                                             End Sub, True, "ActionCommand") Implements ILoadableTabViewModel.OnLoadedCommand


End Class
End Namespace
