' Toggles display of the slide index as a Boolean option. It is bound to
' CustomAlgoOptions.CustomBaseAlgoOptions.ShowSlideIndex on the TocContentOptions passed in,
' alongside the update command the base class receives.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.AgendaSlide
    Public Class ShowSlideIndexViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideIndex

        Public Overrides ReadOnly Property ToolTip As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideIndexToolTip

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' Reads the flag live on each call, so this view model keeps no copy of its own that could
        ''' drift from the options object.
        ''' </summary>
        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSlideIndex
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSlideIndex = newValue
        End Sub
    End Class
End Namespace
