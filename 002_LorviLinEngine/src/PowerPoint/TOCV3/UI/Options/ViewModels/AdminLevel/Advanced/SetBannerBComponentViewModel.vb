' Exposes one Integer option mapped to BannerFillB on the current-item format of the shared
' TocContentOptions. Its label is the B message. The same format object holds the banner and bold
' flags edited by the other current-item view models, so they all share one object.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class SetBannerBComponentViewModel
        Inherits TocOptionViewModelBase(Of Integer)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.B

        Protected Overrides Sub InnerSetValue(newValue As Integer)
            ' No bounds are applied in this class. Any Integer passes straight through. For
            ' example, 300 is stored as 300, and -1 is stored as -1.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.BannerFillB = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Integer
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.BannerFillB
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Integer), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
