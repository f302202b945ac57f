' Maps one Boolean advanced option onto ForceBold of the current-item format held by the shared
' TocContentOptions. It works like the two banner options, which edit the same format object. The
' getter and setter must keep naming the same property so that the control shows what it writes.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class ApplyBoldFontForCurrentSectionViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.ApplyBoldFontForCurrentSection

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' True or False is stored unchanged. Nothing in this class checks the other
            ' current-item format flags before the write.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.ForceBold = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.ForceBold
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
