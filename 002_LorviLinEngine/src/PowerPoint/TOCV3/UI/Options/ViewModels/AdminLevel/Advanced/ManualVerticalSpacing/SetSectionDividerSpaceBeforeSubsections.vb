' Exposes one Single spacing value for section divider slides, read from and written to
' ManualSpacingSections.SpaceBeforeSubSections under ManVerticalSpacing. Its label is the
' SpaceBeforeSubsections message with decimal-number formatting, identical to the agenda-slide and
' subsection-divider labels. Only the ManualSpacingSections group in the two overrides
' distinguishes it. Both overrides must change together if the field moves.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Common.Language
Imports LorvilinProvider=LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers.OptionDescriptionHelper
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class SetSectionDividerSpaceBeforeSubsections
        Inherits SingleTocOptionViewModelBase

        Public Overrides ReadOnly Property Description As String = LorvilinProvider.GenerateDescriptionWithDecimalNumber(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSubsections)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            ' No rounding or bounds are applied here. For example, 3.75 is stored exactly as the
            ' Single 3.75.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSections.SpaceBeforeSubSections = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSections.SpaceBeforeSubSections
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
