' Exposes the text shown before the section number as a string option. The base class read and
' write hooks are mapped onto the BeforeSecNum script of the shared TocContentOptions.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.CustomNumbering
    Public Class SetTextBeforeSectionNumberViewModel
        Inherits TocOptionViewModelBase(Of String)

        Public Overrides ReadOnly Property Description As String = Common.Language.Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforeSectionNumber

        Protected Overrides Function InnerGetValue() As String
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSecNum
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSecNum = newValue
        End Sub

        ''' <summary>
        ''' Both arguments go to the base, which exposes the options object that the two hooks use.
        ''' </summary>
        Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of String), tocOptions As TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub
    End Class
End Namespace
