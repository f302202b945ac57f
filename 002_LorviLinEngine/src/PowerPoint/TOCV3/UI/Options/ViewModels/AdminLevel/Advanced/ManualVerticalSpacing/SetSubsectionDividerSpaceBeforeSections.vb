' Exposes one Single spacing value for subsection divider slides, stored in
' ManualSpacingSubSections.SpaceBeforeSections under ManVerticalSpacing. It carries the same
' SpaceBeforeSections label as the agenda-slide and section-divider versions. Only the
' ManualSpacingSubSections group keeps its value separate from theirs, so both overrides must keep
' that group when the file is copied or edited.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Common.Language
Imports LorvilinProvider=LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers.OptionDescriptionHelper
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class SetSubsectionDividerSpaceBeforeSections
        Inherits SingleTocOptionViewModelBase
        Public Overrides ReadOnly Property Description As String = LorvilinProvider.GenerateDescriptionWithDecimalNumber(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSections)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            ' Writing this field does not alter ManualSpacing or ManualSpacingSections, which hold
            ' same-named values for the other slide kinds.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSubSections.SpaceBeforeSections = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSubSections.SpaceBeforeSections
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
