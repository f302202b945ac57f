' Exposes one Single spacing value for the agenda slide, read from and written to
' ManualSpacing.SpaceBeforeSlides under ManVerticalSpacing. It is one of three agenda-slide
' spacing view models; the other two cover sections and subsections and share the same
' ManualSpacing group. Its label and its Single handling match those siblings. Only the target
' field differs.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorvilinProvider=LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers.OptionDescriptionHelper
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class SetAgendaSlideSpaceBeforeSlides
        Inherits SingleTocOptionViewModelBase

        Public Overrides ReadOnly Property Description As String = LorvilinProvider.GenerateDescriptionWithDecimalNumber(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSlides)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            ' The Single is stored with no range check in this class. For example, 12.5 is saved
            ' as 12.5, and a negative number is saved unchanged.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacing.SpaceBeforeSlides = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacing.SpaceBeforeSlides
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
