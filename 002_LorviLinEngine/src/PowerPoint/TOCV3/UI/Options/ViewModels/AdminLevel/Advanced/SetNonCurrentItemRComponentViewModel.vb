' Exposes one Integer option bound to the R field of myColorOfNonCurrentItems in the shared
' TocContentOptions. With the G and B view models, it lets each channel be edited separately on
' one shared color object. That object also carries the UseFixedColor toggle. Both overrides must
' keep naming R, so the control reads back the channel it writes.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class SetNonCurrentItemRComponentViewModel
        Inherits TocOptionViewModelBase(Of Integer)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.R

        Protected Overrides Sub InnerSetValue(newValue As Integer)
            ' Only R changes. The other channels stay as they are, so setting 255 here with G and
            ' B at 0 leaves a color of 255, 0, 0.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.myColorOfNonCurrentItems.R = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Integer
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.myColorOfNonCurrentItems.R
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Integer), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
