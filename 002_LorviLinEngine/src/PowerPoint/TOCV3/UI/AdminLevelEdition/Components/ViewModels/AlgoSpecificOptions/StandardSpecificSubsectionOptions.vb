' Bundles the subsection-level agenda options shown for the Standard algorithm, the counterpart of
' the section-level bundle. All option view models are created in the constructor over one
' TocContentOptions instance. On/off options share the boolean update command, and the slide-title
' selection uses the choice command plus the allow-choice provider. Properties are typed with
' concrete view model classes, so bindings can reach members beyond the shared option interface.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels.AlgoSpecificOptions

    Public Class StandardSpecificSubsectionOptions

        Public Sub New(tocOptions As TocContentOptions, booleanUpdateCommand As IValueUpdateCommand(Of Boolean),
                       booleanChoiceUpdateCommand As IValueUpdateCommand(Of ITocOptionChoice(Of Boolean)),
                       allowOptionChoiceProvider As AllowOptionChoiceProvider,
                       layoutCopierViewModel As LayoutCopierViewModel)
            DisplayOtherSubsections = New DisplayOtherSubsectionsViewModel(booleanUpdateCommand, tocOptions)
            ' The copier is stored as given rather than created here, so the caller decides
            ' whether it is shared.
            Me.LayoutCopierViewModel = layoutCopierViewModel

            ' The parent-section option exists only in this subsection bundle, not in the section
            ' one.
            DisplaySubsectionParentSectionViewModel =
                New DisplaySubsectionParentSectionViewModel(booleanUpdateCommand, tocOptions)
            SelectSubsectionSlideTitlesDisplayedViewModel =
                New SelectSubsectionSlideTitlesDisplayedViewModel(booleanChoiceUpdateCommand,
                                                                  allowOptionChoiceProvider, tocOptions)
            DisplayOtherSections = New DisplayOtherSectionsViewModel(booleanUpdateCommand, tocOptions)
            ' Uses the subsection-divider variant of the unnumbered-sections option, not the
            ' section-divider one.
            DisplayUnnumberedSections = New DisplayUnnumberedSectionsInSubsectionDividerViewModel(booleanUpdateCommand,
                                                                                                  tocOptions)
            DisplayAppendixSections = New DisplayAppendixSectionsViewModel(booleanUpdateCommand, tocOptions)
        End Sub

        Public Property DisplayOtherSubsections As DisplayOtherSubsectionsViewModel

        Public Property LayoutCopierViewModel As LayoutCopierViewModel
        Public Property DisplaySubsectionParentSectionViewModel As DisplaySubsectionParentSectionViewModel
        Public Property SelectSubsectionSlideTitlesDisplayedViewModel As SelectSubsectionSlideTitlesDisplayedViewModel
        Public Property DisplayOtherSections As DisplayOtherSectionsViewModel
        Public Property DisplayUnnumberedSections As DisplayUnnumberedSectionsInSubsectionDividerViewModel
        Public Property DisplayAppendixSections As DisplayAppendixSectionsViewModel
    End Class
End Namespace
