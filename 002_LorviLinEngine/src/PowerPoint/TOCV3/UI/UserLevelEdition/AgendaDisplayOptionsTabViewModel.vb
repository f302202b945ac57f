' Builds the agenda display-options tab: on construction it builds the TOC content, then creates
' every user option view model. Each option gets a value update command whose decorator chain
' saves the presentation and records a tracked action. Each option is then wrapped with the one
' shared GlobalPropertyDisabling instance, whose callback re-raises change notification for all
' properties. Derived properties combine the subsection-divider options so the
' slide-titles-in-subsection-dividers checkbox follows its parent option.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Decorators
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Language
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.TOCV3.UI.UserLevelEdition
Public Class AgendaDisplayOptionsTabViewModel
    Inherits NotifyPropertyChangedBase
    Implements AdminLevelEdition.IPresentationOptionsTabViewModel

    ''' <summary>
    ''' Raised through OnLoadedCommand when the tab's view is loaded.
    ''' </summary>
    Public Event Selected()

    Public Property DisplayReminders As IUserTocOptionViewModel
    Public Property DisplayBreadcrumb As IUserTocOptionViewModel
    Public Property DisplaySectionDividers As IUserTocOptionViewModel
    Public Property DisplaySlideTitlesInSectionDividers As IUserTocOptionViewModel
    Public Property DisplaySubSectionTitlesInSectionDividers As IUserTocOptionViewModel
    Public Property DisplaySubSectionDividers As IUserTocOptionViewModel
    Public Property DisplaySlideTitlesInSubSectionDividers As IUserTocOptionViewModel
    Public Property DisplaySubSectionTitlesInAgendaSlide As IUserTocOptionViewModel
    Public Property DisplaySlideTitlesInAgendaSlide As IUserTocOptionViewModel
    Public Property DoNotCountHiddenSlidesInPagination As IUserTocOptionViewModel

    ''' <summary>
    ''' Set once in the constructor and not recomputed afterwards.
    ''' </summary>
    Public ReadOnly Property IsStandardAlgo As Boolean

    ''' <summary>
    ''' Both conditions are needed: with subsection dividers off, the checkbox is disabled even if
    ''' its own option is available.
    ''' </summary>
    Public ReadOnly Property DisplaySlideTitlesInSubSectionDividersEnabled As Boolean
        Get
            Return DisplaySubSectionDividers.Value AndAlso DisplaySlideTitlesInSubSectionDividers.IsAvailable
        End Get
    End Property

    Public ReadOnly Property DisplaySlideTitlesInSubSectionDividersToolTip As String
        Get
            If DisplaySlideTitlesInSubSectionDividersEnabled Then
                Return Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubSectionDividersContainOwnSlideTitles
            End If
            Return String.Format(Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledGoToTab, Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.Title)
        End Get
    End Property

    ''' <summary>
    ''' The getter masks the stored value: subsection dividers off and stored True reads as False,
    ''' while the setter writes the stored option directly.
    ''' </summary>
    Public Property DisplaySlideTitlesInSubSectionDividersChecked As Boolean
        Get
            Return DisplaySubSectionDividers.Value AndAlso DisplaySlideTitlesInSubSectionDividers.Value
        End Get
        Set(newValue As Boolean)
            DisplaySlideTitlesInSubSectionDividers.Value = newValue
        End Set
    End Property

    Public ReadOnly Property Disabling As GlobalPropertyDisabling

    Friend Sub New(tocController As TocController)
        ' True only when the presentation's algorithm UID equals the literal "Standard".
        _IsStandardAlgo = TOCalgorithm.GetAlgoUID(tocController.Toc.Pres) = "Standard"
        ' Must be assigned before the WithPropertyDisabling calls below, because they read
        ' Disabling and would otherwise wrap every option with Nothing.
        _Disabling = New GlobalPropertyDisabling(AddressOf NotifyAllPropertiesChanged)

        'BuildTocContent when dipslay option tab is clicked
        Dim presentationAsTocItem = tocController.Toc
        ' Runs before any option view model is created, once for each construction of this tab
        ' view model.
        tocController.BuildTocContent(True)

        ' Only this option passes an identity tracking condition and sendMetadata False; all other
        ' options use the defaults (no condition, metadata sent).
        DisplayReminders = WithPropertyDisabling(New DisplayReminders(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTHideReminders, Function(b) b, False), tocController))
        DisplayBreadcrumb = WithPropertyDisabling(New DisplayBreadcrumb(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTToggleDisplayBreadcrumbs), tocController))
        ' Computed once from the presentation and shared by the section-divider and hidden-slide
        ' pagination options, so both see the same value for the lifetime of this tab.
        Dim paginationVisible As Boolean = Operations.UpdatePagination.ContainsOnlyStandardSlideNumberPlaceholder(presentationAsTocItem.Pres)
        DisplaySectionDividers = WithPropertyDisabling(New DisplaySectionDividers(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTHideSectionDividersSlide), tocController, paginationVisible))
        DisplaySlideTitlesInSectionDividers = WithPropertyDisabling(New DisplaySlideTitlesInSectionDividers(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTToggleDisplayTitlesSectionDivider), tocController))
        DisplaySubSectionTitlesInSectionDividers = WithPropertyDisabling(New DisplaySubSectionTitlesInSectionDividers(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTToggleDisplaySubsectionTitles), tocController))
        DisplaySubSectionDividers = WithPropertyDisabling(New DisplaySubSectionDividers(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTSubSectionsHaveDividerChange), tocController))
        DisplaySlideTitlesInSubSectionDividers = WithPropertyDisabling(New DisplaySlideTitlesInSubSectionDividers(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTToggleDisplayTitlesSubDivider), tocController))

        ' Stored under DisplaySubSectionTitlesInAgendaSlide although the class created is
        ' DisplaySubSectionsInAgendaSlide.
        DisplaySubSectionTitlesInAgendaSlide = WithPropertyDisabling(New DisplaySubSectionsInAgendaSlide(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTTOCHasSubSectionTitlesChange), tocController))
        DisplaySlideTitlesInAgendaSlide = WithPropertyDisabling(New DisplaySlideTitlesInAgendaSlide(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTTOCHasSlideTitlesChange), tocController))

        DoNotCountHiddenSlidesInPagination = WithPropertyDisabling(New DoNotCountHiddenSlidesInPagination(CreateValueUpdateCommand(presentationAsTocItem, LorviLinActions.PPTToggleDoNotCountHiddenSlidesInPagination), tocController, paginationVisible))
    End Sub

    ''' <summary>
    ''' Decorators nest from inside out: SimpleValueUpdate is wrapped by WithSave for the given
    ''' presentation, and WithStatTracking is the outermost layer, recording the given action with
    ''' the optional condition and metadata flag.
    ''' </summary>
    Private Shared Function CreateValueUpdateCommand(presentationAsTocItem As IPresentationAsTocItem, lorvilinAction As LorviLinActions, Optional trackingCondition As Func(Of Boolean, Boolean) = Nothing, Optional sendMetadata As Boolean = True) As IValueUpdateCommand(Of Boolean)
        Return New WithStatTracking(New WithSave(Of Boolean)(New SimpleValueUpdate(Of Boolean), presentationAsTocItem), lorvilinAction, trackingCondition, sendMetadata)
    End Function

    ''' <summary>
    ''' Every option shares the single Disabling instance, so one disabling state covers the whole
    ''' tab.
    ''' </summary>
    Private Function WithPropertyDisabling(userOption As IUserTocOptionViewModel) As IUserTocOptionViewModel
        Return New UserTocOptionViewModelWithPropertyDisabling(userOption, Disabling)
    End Function

    Public ReadOnly Property Header As String Implements AdminLevelEdition.IPresentationOptionsTabViewModel.Header
        Get
            Return Language.Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.Title
        End Get
    End Property

    Public ReadOnly Property IconKey As String Implements AdminLevelEdition.IPresentationOptionsTabViewModel.IconKey
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Executing the command raises Selected, and the command is created once with the view model.
    ''' </summary>
    Public ReadOnly Property OnLoadedCommand As ICommand = New ActionCommand(Sub() RaiseEvent Selected(), True, "ActionCommand")
End Class
End Namespace
