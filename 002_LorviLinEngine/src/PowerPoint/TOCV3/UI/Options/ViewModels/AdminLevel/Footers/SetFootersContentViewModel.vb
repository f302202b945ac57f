' Exposes the FooterScript text of the FooterWrapper passed to the constructor as a String option
' view model with Nothing as Description; the accessors act on that wrapper rather than on
' TocOptions, which goes only to the base.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Footers
    Public Class SetFootersContentViewModel
        Inherits TocOptionViewModelBase(Of String)
        Private ReadOnly _footerWrapper As FooterWrapper

        Public Overrides ReadOnly Property Description As String = Nothing

        Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of String),
                       tocOptions As TocContentOptions,
                       footerWrapper As FooterWrapper)
            MyBase.New(valueUpdateCommand, tocOptions)
            _footerWrapper = footerWrapper
        End Sub

        Protected Overrides Function InnerGetValue() As String
            Return _footerWrapper.FooterScript
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            ' The string is handed to the wrapper unchanged.
            _footerWrapper.FooterScript = newValue
        End Sub
    End Class
End Namespace
