' Toggles whether section numbers are shown, as a Boolean option backed by ShowSectionNums. That
' flag lives under CustomAlgoOptions.CustomBaseAlgoOptions, not under TocSlidesOptions like the
' neighbouring agenda settings.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.AgendaSlide
    Public Class ShowSectionNumberViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSectionNumber

        Public Overrides ReadOnly Property ToolTip As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSectionNumberToolTip

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSectionNums
        End Function

        ''' <summary>
        ''' The value is written straight into the nested options object, so both CustomAlgoOptions
        ''' and CustomBaseAlgoOptions must be non-Nothing for the read and the write to succeed.
        ''' </summary>
        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSectionNums = newValue
        End Sub
    End Class
End Namespace
