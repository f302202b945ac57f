' Exposes one Integer option bound to the B field of myColorOfNonCurrentItems in the shared
' TocContentOptions. It is one of three per-channel view models, with the R and G versions, that
' each edit one field of the same color object. The UseFixedColor toggle lives on that object too.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class SetNonCurrentItemBComponentViewModel
        Inherits TocOptionViewModelBase(Of Integer)


        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.B

        Protected Overrides Sub InnerSetValue(newValue As Integer)
            ' Only the B channel is written. R, G and UseFixedColor keep their current values.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.myColorOfNonCurrentItems.B = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Integer
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.myColorOfNonCurrentItems.B
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Integer), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
