' Exposes one Single spacing value for the agenda slide, bound to
' ManualSpacing.SpaceBeforeSubSections under ManVerticalSpacing. The SpaceBeforeSubsections label
' is shared word for word with the section-divider and subsection-divider versions. A maintainer
' can tell them apart only by the ManualSpacing, ManualSpacingSections or ManualSpacingSubSections
' group that each one writes.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorvilinProvider=LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers.OptionDescriptionHelper
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class SetAgendaSlideSpaceBeforeSubsections
        Inherits SingleTocOptionViewModelBase
        Public Overrides ReadOnly Property Description As String = LorvilinProvider.GenerateDescriptionWithDecimalNumber(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSubsections)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            ' The property name here uses a capital S in SubSections, unlike the class name. The
            ' getter below must use the same spelling.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacing.SpaceBeforeSubSections = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacing.SpaceBeforeSubSections
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
