' Exposes one Integer option bound to the G field of myColorOfNonCurrentItems in the shared
' TocContentOptions. It works together with the R and B view models, which edit the other two
' fields of that same color object. Its label is the G message, and the constructor forwards both
' arguments unchanged.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class SetNonCurrentItemGComponentViewModel
        Inherits TocOptionViewModelBase(Of Integer)


        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.G

        Protected Overrides Sub InnerSetValue(newValue As Integer)
            ' The Integer is stored as given, with no range check here. For example, 128 is saved
            ' as 128.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.myColorOfNonCurrentItems.G = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Integer
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.myColorOfNonCurrentItems.G
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Integer), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
