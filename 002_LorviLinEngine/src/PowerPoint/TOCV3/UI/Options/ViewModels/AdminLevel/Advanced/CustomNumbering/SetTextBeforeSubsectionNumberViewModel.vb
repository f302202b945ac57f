' Binds a String advanced option to BeforeSubSecNum in the Scripts group of the shared
' TocContentOptions. The update command and options go to the base constructor unchanged. The
' getter returns the stored string as it is, and the setter stores the new one as it is.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.CustomNumbering
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.CustomNumbering

    Public Class SetTextBeforeSubsectionNumberViewModel : Inherits TocOptionViewModelBase(Of String)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforeSubsectionNumber

        Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of String), tocOptions As TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)

        End Sub

        Protected Overrides Function InnerGetValue() As String
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSubSecNum
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            ' No trimming or null check is made. For example, "Part " is saved with its trailing
            ' space, and an empty string or Nothing is saved exactly as passed.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSubSecNum = newValue
        End Sub
    End Class
End Namespace
