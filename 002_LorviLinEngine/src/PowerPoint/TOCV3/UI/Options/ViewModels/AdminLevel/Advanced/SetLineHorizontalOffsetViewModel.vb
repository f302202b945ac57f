' Exposes XOffset of LineBelowSection as a Single option view model built on
' SingleTocOptionViewModelBase, reading and writing it in place on TocOptions.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class SetLineHorizontalOffsetViewModel
        Inherits SingleTocOptionViewModelBase

        ''' <summary>
        ''' As an auto-property initializer, this runs once per instance:
        ''' GenerateDescriptionWithDecimalNumber builds the label from the message text when the
        ''' view model is created, not on each read.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = OptionDescriptionHelper.GenerateDescriptionWithDecimalNumber( _
            Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.LineHorizontalOffset)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.LineBelowSection.XOffset = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.LineBelowSection.XOffset
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
