' Exposes one Boolean toggle bound to ManVerticalSpacing.UseManualSpacing, alongside the three
' agenda-slide spacing values held in ManualSpacing. The section-divider and subsection-divider
' toggles show the same SetSpecificSpacing text. The three are told apart only by the flag that
' each one writes: this one, UseSpecificSpacingForSecDivider, or
' UseSpecificSpacingForSubSecDivider.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class UseAgendaSlideManualVerticalSpacing
        Inherits TocOptionViewModelBase(Of Boolean)


        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SetSpecificSpacing


        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' This flag is set on its own. No spacing value is changed or reset when it flips.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.UseManualSpacing = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.UseManualSpacing
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
