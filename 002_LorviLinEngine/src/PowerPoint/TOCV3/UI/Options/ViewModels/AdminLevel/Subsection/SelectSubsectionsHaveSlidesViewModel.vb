' Multiple choice option for whether subsections may start with their own slide. The answer is
' stored in SubSectionsCanHaveSlide directly on TocContentOptions, not on its subsection slide
' settings.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection
    Public Class SelectSubsectionsHaveSlidesViewModel
        Inherits TocOptionMultipleChoiceViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Common.Language.Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.StartSubsectionsWithDivider

        Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of Boolean)
            Return GetChoiceFromValue(TocOptions.SubSectionsCanHaveSlide)
        End Function

        Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of Boolean))
            ' Only the Boolean inside the choice is kept, so a Nothing choice fails on this line.
            TocOptions.SubSectionsCanHaveSlide = newValue.Value
        End Sub

        Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of ITocOptionChoice(Of Boolean)), provider As ITocOptionChoiceProvider(Of Boolean), tocOptions As TocContentOptions)
            ' Each instance passes its own AllChoices(Of Boolean) to the base.
            MyBase.New(valueUpdateCommand, provider, tocOptions, New AllChoices(Of Boolean))
        End Sub
    End Class
End Namespace
