' Edits the agenda slide's title text as a String option. It reads and writes
' TocSlidesOptions.SlideTitle on the TocContentOptions handed to the base constructor together
' with the update command.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.AgendaSlide
    Public Class SetAgendaSlideTitleViewModel
        Inherits TocOptionViewModelBase(Of String)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.SetAgendaSlideTitle

        Public Overrides ReadOnly Property ToolTip As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.SetAgendaSlideTitleToolTip

        Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of String), tocOptions As TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        Protected Overrides Function InnerGetValue() As String
            Return TocOptions.TocSlidesOptions.SlideTitle
        End Function

        ''' <summary>
        ''' The string is stored exactly as given, with no trimming or checks in this class, so an
        ''' empty value or Nothing is kept as is.
        ''' </summary>
        Protected Overrides Sub InnerSetValue(newValue As String)
            TocOptions.TocSlidesOptions.SlideTitle = newValue
        End Sub
    End Class
End Namespace
