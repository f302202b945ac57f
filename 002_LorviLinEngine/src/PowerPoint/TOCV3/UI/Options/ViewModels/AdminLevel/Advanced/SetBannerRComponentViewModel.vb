' Binds the integer BannerFillR of currentItemFormat to an option view model that keeps no value
' of its own: the accessors read and write the field in place on the TocOptions object.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class SetBannerRComponentViewModel
        Inherits TocOptionViewModelBase(Of Integer)
        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.R

        Protected Overrides Sub InnerSetValue(newValue As Integer)
            ' Any integer passed in is written as is, with no clamping or check in this override.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.BannerFillR = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Integer
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.BannerFillR
        End Function

        ''' <summary>
        ''' Arguments pass straight to the base, which supplies TocOptions.
        ''' </summary>
        Public Sub New(updateCommand As IValueUpdateCommand(Of Integer), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
