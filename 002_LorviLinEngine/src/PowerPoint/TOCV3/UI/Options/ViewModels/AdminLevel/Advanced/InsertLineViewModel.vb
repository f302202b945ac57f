' Exposes the UseLineBelowSections flag of the Lines options as a Boolean option view model. Both
' accessors go through Lines on the TocOptions object given to the base constructor, so a read
' reports the stored option and a write changes it directly, with no copy kept in the view model.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class InsertLineViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.InsertLine

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.UseLineBelowSections
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.UseLineBelowSections = newValue
        End Sub

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
