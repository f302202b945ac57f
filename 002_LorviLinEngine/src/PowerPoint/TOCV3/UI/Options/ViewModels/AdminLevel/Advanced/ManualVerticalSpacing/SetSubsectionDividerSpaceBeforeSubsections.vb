' Exposes one Single spacing value for subsection divider slides, mapped to
' ManualSpacingSubSections.SpaceBeforeSubSections under ManVerticalSpacing. With its two siblings,
' it completes the nine spacing values, three for each slide kind. Each of the nine pairs one of
' the groups ManualSpacing, ManualSpacingSections or ManualSpacingSubSections with one of three
' field names.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Common.Language
Imports LorvilinProvider=LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers.OptionDescriptionHelper
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class SetSubsectionDividerSpaceBeforeSubsections
        Inherits SingleTocOptionViewModelBase

        ''' <summary>
        ''' The label is the SpaceBeforeSubsections message with decimal-number formatting. This
        ''' text appears on the other two slide kinds too.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = LorvilinProvider.GenerateDescriptionWithDecimalNumber(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSubsections)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            ' No validation is done in this class. Any Single, including negative values, is
            ' stored unchanged.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSubSections.SpaceBeforeSubSections = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSubSections.SpaceBeforeSubSections
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
