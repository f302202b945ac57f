' Multiple choice option for whether subsection dividers show slide titles of their own. It
' converts between the stored CanContainOwnSlideTitles flag and the choice objects the base works
' with.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection
    Public Class SelectSubsectionSlideTitlesDisplayedViewModel
        Inherits TocOptionMultipleChoiceViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Common.Language.Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.DisplaySlideTitlesInSubsectionDividers

        Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of Boolean)
            Return GetChoiceFromValue(TocOptions.SubSectionSlideOptions.CanContainOwnSlideTitles)
        End Function

        Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of Boolean))
            ' newValue must not be Nothing, since its Value is read directly. Only that Boolean is
            ' stored, not the choice object.
            TocOptions.SubSectionSlideOptions.CanContainOwnSlideTitles = newValue.Value
        End Sub

        Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of ITocOptionChoice(Of Boolean)), provider As ITocOptionChoiceProvider(Of Boolean), tocOptions As TocContentOptions)
            ' Each instance creates its own AllChoices(Of Boolean) and passes it to the base along
            ' with the provider.
            MyBase.New(valueUpdateCommand, provider, tocOptions, New AllChoices(Of Boolean))
        End Sub
    End Class
End Namespace
