' Exposes one Single spacing value for the agenda slide, mapped to
' ManualSpacing.SpaceBeforeSections under ManVerticalSpacing. The section-divider and
' subsection-divider view models use the same message text but write ManualSpacingSections and
' ManualSpacingSubSections instead. Only the property path tells these three apart, so the path
' must stay distinct when files are copied.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorvilinProvider=LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers.OptionDescriptionHelper
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class SetAgendaSlideSpaceBeforeSections
        Inherits SingleTocOptionViewModelBase


        ''' <summary>
        ''' The label comes from the SpaceBeforeSections message run through
        ''' GenerateDescriptionWithDecimalNumber, reached through the LorvilinProvider import alias.
        ''' It is computed once per instance.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = LorvilinProvider.GenerateDescriptionWithDecimalNumber(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSections)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacing.SpaceBeforeSections = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacing.SpaceBeforeSections
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
