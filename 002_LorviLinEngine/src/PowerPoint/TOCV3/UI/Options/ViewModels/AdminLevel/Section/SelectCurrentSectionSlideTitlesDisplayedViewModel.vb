' Presents the CanContainOwnSlideTitles Boolean of SectionSlideOptions as a multiple-choice
' option. The constructor hands the base class the choice provider plus a new AllChoices(Of
' Boolean). Reading converts the stored Boolean into a choice object through GetChoiceFromValue,
' and writing unwraps the chosen object's Value back into the flag.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
    Public Class SelectCurrentSectionSlideTitlesDisplayedViewModel : Inherits TocOptionMultipleChoiceViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.SectionOptions.DisplayOwnSlideTitles

        ''' <summary>
        ''' A fresh AllChoices(Of Boolean) is created for each instance and passed to the base
        ''' together with the provider and options.
        ''' </summary>
        Sub New(updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of Boolean)), provider As ITocOptionChoiceProvider(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(updateValueCommand, provider, tocOptions, New AllChoices(Of Boolean)())
        End Sub

        Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of Boolean)
            ' The stored Boolean is not exposed directly. It is turned into the matching
            ' ITocOptionChoice so that the UI works with choice objects.
            Return GetChoiceFromValue(TocOptions.SectionSlideOptions.CanContainOwnSlideTitles)
        End Function

        Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of Boolean))
            ' Only the Boolean inside the choice is kept. A Nothing choice throws
            ' NullReferenceException on .Value.
            TocOptions.SectionSlideOptions.CanContainOwnSlideTitles = newValue.Value
        End Sub
    End Class
End Namespace
