' Exposes Weight of LineBelowSection as a Single option view model whose MinValue is 0; the
' accessors read and write the stored weight in place on TocOptions.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class SetLineWeightViewModel
        Inherits SingleTocOptionViewModelBase

        Public Overrides ReadOnly Property Description As String = OptionDescriptionHelper.GenerateDescriptionWithDecimalNumber( _
            Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.LineWeight)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.LineBelowSection.Weight = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.LineBelowSection.Weight
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
            ' Runs after MyBase.New returns, so during base construction MinValue is still
            ' Nothing; from here on it is 0, and no upper bound is given.
            MinValue = 0
        End Sub

        ''' <summary>
        ''' Auto-property override with no initializer, so it holds Nothing until the constructor
        ''' assigns 0.
        ''' </summary>
        Public Overrides Property MinValue As Single?
    End Class
End Namespace
