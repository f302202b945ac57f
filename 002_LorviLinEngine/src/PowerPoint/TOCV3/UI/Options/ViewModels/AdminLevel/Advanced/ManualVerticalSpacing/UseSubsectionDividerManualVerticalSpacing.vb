' Exposes one Boolean toggle bound to ManVerticalSpacing.UseSpecificSpacingForSubSecDivider,
' paired with the subsection-divider values in ManualSpacingSubSections. It reuses the
' SetSpecificSpacing label of the other two spacing toggles. The constructor forwards the update
' command and options to the base unchanged. Both overrides read and write the same flag.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class UseSubsectionDividerManualVerticalSpacing
        Inherits TocOptionViewModelBase(Of Boolean)


        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SetSpecificSpacing


        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' The write touches only this flag. The ManualSpacingSubSections values stay as they
            ' were, whichever way it is set.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.UseSpecificSpacingForSubSecDivider = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.UseSpecificSpacingForSubSecDivider
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
