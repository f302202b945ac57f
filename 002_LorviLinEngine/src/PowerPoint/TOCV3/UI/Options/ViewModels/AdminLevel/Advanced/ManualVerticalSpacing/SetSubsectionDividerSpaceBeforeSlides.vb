' Exposes one Single spacing value for subsection divider slides, bound to
' ManualSpacingSubSections.SpaceBeforeSlides under ManVerticalSpacing. It sits beside the sections
' and subsections values of the same group. It matches the section-divider and agenda-slide
' versions in label and type, and differs only in the group named in both overrides. The
' constructor forwards its arguments unchanged.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Common.Language
Imports LorvilinProvider=LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers.OptionDescriptionHelper
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class SetSubsectionDividerSpaceBeforeSlides
        Inherits SingleTocOptionViewModelBase

        Public Overrides ReadOnly Property Description As String = LorvilinProvider.GenerateDescriptionWithDecimalNumber(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSlides)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            ' The Single goes in as given. For example, writing 8 and then reading gives back 8,
            ' because both overrides use the same path.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSubSections.SpaceBeforeSlides = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSubSections.SpaceBeforeSlides
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
