' Presents the CanContainOwnSubSections Boolean of SectionSlideOptions as a multiple-choice option
' built from the given provider and a new AllChoices(Of Boolean). GetChoiceFromValue converts the
' stored Boolean into a choice for display, and writing copies the selected choice's Value back
' into the flag.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
    Public Class SelectCurrentSectionSubsectionTitlesDisplayedViewModel : Inherits TocOptionMultipleChoiceViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.SectionOptions.DisplayOwnSubsectionTitles

        Sub New(updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of Boolean)), provider As ITocOptionChoiceProvider(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            ' Each instance gets its own AllChoices(Of Boolean), passed to the base along with the
            ' provider and the shared options.
            MyBase.New(updateValueCommand, provider, tocOptions, New AllChoices(Of Boolean)())
        End Sub

        Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of Boolean)
            ' Maps the current flag to its choice object so that the selection shown matches the
            ' stored value.
            Return GetChoiceFromValue(TocOptions.SectionSlideOptions.CanContainOwnSubSections)
        End Function

        Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of Boolean))
            ' Discards the choice wrapper and keeps only its Boolean. Passing Nothing throws
            ' NullReferenceException on .Value.
            TocOptions.SectionSlideOptions.CanContainOwnSubSections = newValue.Value
        End Sub
    End Class
End Namespace
