' Handles subsection titles the same way. The Boolean CanContainSubSectionTitles on
' TocSlidesOptions is shown as a choice obtained from GetChoiceFromValue, and selecting a choice
' stores its Value back on the same options object.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.AgendaSlide
    Public Class SelectSubsectionTitlesDisplayedViewModel
        Inherits TocOptionMultipleChoiceViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSubSectionTitles

        ''' <summary>
        ''' String.Format fills the tooltip template with the display-options Title message, and the
        ''' result is computed once at construction.
        ''' </summary>
        Public Overrides ReadOnly Property ToolTip As String = String.Format(Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSubSectionTitlesToolTip, Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.Title)

        Public Sub New(updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of Boolean)), provider As ITocOptionChoiceProvider(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateValueCommand, provider, tocOptions, New AllChoices(Of Boolean))
        End Sub

        Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of Boolean)
            Return GetChoiceFromValue(TocOptions.TocSlidesOptions.CanContainSubSectionTitles)
        End Function

        ''' <summary>
        ''' Writes to the TocContentOptions directly, so any other holder of that same object reads
        ''' the new CanContainSubSectionTitles value on its next read.
        ''' </summary>
        Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of Boolean))
            TocOptions.TocSlidesOptions.CanContainSubSectionTitles = newValue.Value
        End Sub
    End Class
End Namespace
