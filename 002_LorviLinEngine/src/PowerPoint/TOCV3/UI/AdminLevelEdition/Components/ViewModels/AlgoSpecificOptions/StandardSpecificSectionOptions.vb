' Bundles the section-level agenda options shown for the Standard algorithm into one object for
' binding. The constructor builds every option view model over the same TocContentOptions, so they
' all read and write one options instance. Plain on/off options share the boolean update command,
' while the two title-selection options share the choice update command and the allow-choice
' provider. Nothing is built later, so the properties hold whatever the constructor set unless a
' caller replaces them.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels.AlgoSpecificOptions

    Public Class StandardSpecificSectionOptions
        Public Property LayoutCopierViewModel As LayoutCopierViewModel

        ''' <summary>
        ''' Typed as the option interface, so a caller may assign any boolean option view model; the
        ''' subsection counterpart uses concrete types instead.
        ''' </summary>
        Public Property DisplayOtherSections As ITocOptionViewModel(Of Boolean)
        Public Property DisplayOtherSubsections As ITocOptionViewModel(Of Boolean)
        Public Property DisplayUnnumberedSections As ITocOptionViewModel(Of Boolean)
        Public Property DisplayAppendixSections As ITocOptionViewModel(Of Boolean)

        Public Property SelectCurrentSectionSlideTitlesDisplayedViewModel As SelectCurrentSectionSlideTitlesDisplayedViewModel
        Public Property SelectCurrentSectionSubsectionTitlesDisplayedViewModel As SelectCurrentSectionSubsectionTitlesDisplayedViewModel

        Sub New(tocOptions As TocContentOptions,
                booleanUpdateCommand As IValueUpdateCommand(Of Boolean),
                booleanChoiceUpdateCommand As IValueUpdateCommand(Of ITocOptionChoice(Of Boolean)),
                allowOptionChoiceProvider As AllowOptionChoiceProvider, layoutCopierViewModel As LayoutCopierViewModel)
            Me.LayoutCopierViewModel = layoutCopierViewModel
            DisplayOtherSections = New DisplayOtherSectionsViewModel(booleanUpdateCommand, tocOptions)
            DisplayOtherSubsections = New DisplayOtherSubsectionsViewModel(booleanUpdateCommand, tocOptions)
            ' The section-divider variant is used here, whereas the subsection options use the
            ' subsection-divider variant.
            DisplayUnnumberedSections = New DisplayUnnumberedSectionsInSectionDividerViewModel(
                booleanUpdateCommand, tocOptions)
            DisplayAppendixSections = New DisplayAppendixSectionsViewModel(booleanUpdateCommand, tocOptions)
            SelectCurrentSectionSlideTitlesDisplayedViewModel =
                New SelectCurrentSectionSlideTitlesDisplayedViewModel(booleanChoiceUpdateCommand,
                                                                      allowOptionChoiceProvider, tocOptions)

            SelectCurrentSectionSubsectionTitlesDisplayedViewModel =
                New SelectCurrentSectionSubsectionTitlesDisplayedViewModel(booleanChoiceUpdateCommand,
                                                                           allowOptionChoiceProvider, tocOptions)
        End Sub

    End Class

End Namespace
