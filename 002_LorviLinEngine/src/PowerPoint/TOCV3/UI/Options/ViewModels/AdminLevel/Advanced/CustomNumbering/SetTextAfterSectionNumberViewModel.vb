' Exposes the text placed after the section number in custom numbering as a string option. Both
' hooks read and write the AfterSecNum script on the TocContentOptions held by the base view
' model.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.CustomNumbering
    Public Class SetTextAfterSectionNumberViewModel
        Inherits TocOptionViewModelBase(Of String)

        Public Overrides ReadOnly Property Description As String = Common.Language.Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AfterSectionNumber

        Protected Overrides Function InnerGetValue() As String
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.AfterSecNum
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            ' The new text replaces the stored one as it is, so an empty string or Nothing is
            ' written through unchanged.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.AfterSecNum = newValue
        End Sub

        Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of String), tocOptions As TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub
    End Class
End Namespace
