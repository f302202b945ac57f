' Binds the integer G of LineBelowSection to an option view model. The value is read from and
' written to the TocOptions object supplied through the base constructor, with nothing cached in
' the view model.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class SetLineGComponentViewModel
        Inherits TocOptionViewModelBase(Of Integer)
        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.G

        Protected Overrides Sub InnerSetValue(newValue As Integer)
            ' The incoming integer is stored without clamping or validation in this override.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.LineBelowSection.G = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Integer
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.LineBelowSection.G
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Integer), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
