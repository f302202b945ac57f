' Exposes one Boolean toggle bound to UseFixedColor on myColorOfNonCurrentItems in the shared
' TocContentOptions. This is the same object whose R, G and B fields are edited by the three
' channel view models. Its label is the FormatAdjustmentsForNonCurrentItems message, and the
' constructor passes both arguments to the base unchanged.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class UseSpecificFontColorViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.FormatAdjustmentsForNonCurrentItems

        Public Sub New(updateValueCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateValueCommand, tocOptions)
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.myColorOfNonCurrentItems.UseFixedColor
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' Only the flag is written. The stored R, G and B values are kept whether it is set to
            ' True or False.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.myColorOfNonCurrentItems.UseFixedColor = newValue
        End Sub
    End Class
End Namespace
