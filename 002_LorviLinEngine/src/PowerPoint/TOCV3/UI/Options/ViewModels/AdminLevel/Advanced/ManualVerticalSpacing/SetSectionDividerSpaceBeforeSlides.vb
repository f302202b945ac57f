' Exposes one Single spacing value for section divider slides, bound to
' ManualSpacingSections.SpaceBeforeSlides under ManVerticalSpacing. It belongs to the
' section-divider trio with the sections and subsections values, and all three write the same
' ManualSpacingSections group. The getter and setter follow the same chain from the shared
' TocContentOptions, so a value written is the value read back.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Common.Language
Imports LorvilinProvider=LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers.OptionDescriptionHelper
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class SetSectionDividerSpaceBeforeSlides
        Inherits SingleTocOptionViewModelBase

        Public Overrides ReadOnly Property Description As String = LorvilinProvider.GenerateDescriptionWithDecimalNumber(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSlides)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            ' The number is stored as given. For example, 0 is saved as 0, with no fallback to the
            ' agenda-slide spacing in this class.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSections.SpaceBeforeSlides = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSections.SpaceBeforeSlides
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
