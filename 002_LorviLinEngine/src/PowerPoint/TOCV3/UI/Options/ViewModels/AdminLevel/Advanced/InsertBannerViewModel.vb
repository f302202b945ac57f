' Exposes the UseBanner flag of currentItemFormat in the TOC options as a Boolean option view
' model. InnerGetValue reads the flag and InnerSetValue writes it, both through the TocOptions
' object passed to the base constructor, so that options object is the only state this class
' touches.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class InsertBannerViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.InsertBanner

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.UseBanner = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.UseBanner
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
