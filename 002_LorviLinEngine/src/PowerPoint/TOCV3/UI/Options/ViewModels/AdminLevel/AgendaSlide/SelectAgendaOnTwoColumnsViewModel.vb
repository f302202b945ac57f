' Presents the agenda two-column setting as a multiple-choice option whose choice value packs two
' flags. InnerGetValue combines DisplayTOCOnTwocolumns and ForceDisplayTOCOnTwocolumns into an
' AgendaOnTwoColumnsChoiceValue and maps it to a choice with GetChoiceFromValue; InnerSetValue
' splits the chosen value back into the two flags.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.AgendaSlide
    Public Class SelectAgendaOnTwoColumnsViewModel
        Inherits TocOptionMultipleChoiceViewModelBase(Of AgendaOnTwoColumnsChoiceValue)
        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.DisplayAgendaOnTwoColumnns

        Public Overrides ReadOnly Property ToolTip As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.DisplayAgendaOnTwoColumnnsToolTip

        Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of AgendaOnTwoColumnsChoiceValue)
            With TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions
                ' Both flags are looked up together as one key, so DisplayTOCOnTwocolumns True
                ' with ForceDisplayTOCOnTwocolumns False is passed as
                ' AgendaOnTwoColumnsChoiceValue(True, False).
                Return GetChoiceFromValue(New AgendaOnTwoColumnsChoiceValue(.DisplayTOCOnTwocolumns, .ForceDisplayTOCOnTwocolumns))
            End With
        End Function

        Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of AgendaOnTwoColumnsChoiceValue))
            ' newValue must not be Nothing, since .Value is read without a check; both flags are
            ' written from the same choice.
            With newValue
                TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.DisplayTOCOnTwocolumns = .Value.DisplayOnTwoColumns
                TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ForceDisplayTOCOnTwocolumns = .Value.ForceDisplayOnTwoColumns
            End With
        End Sub

        Public Sub New(updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of AgendaOnTwoColumnsChoiceValue)),
                       provider As ITocOptionChoiceProvider(Of AgendaOnTwoColumnsChoiceValue),
                       tocOptions As TocContentOptions)
            ' An AllChoices filter goes to the base along with the provider.
            MyBase.New(updateValueCommand, provider, tocOptions, New AllChoices(Of AgendaOnTwoColumnsChoiceValue))
        End Sub
    End Class
End Namespace
