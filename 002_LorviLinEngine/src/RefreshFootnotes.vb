' Agenda operation that brings footnotes in line with the presentation's footnote options: when
' footnotes are enabled, every slide's footnotes are rebuilt; otherwise any footnote shape left on
' a slide is deleted. The presentation is fixed at construction, and Label gives the progress
' text.
Imports LorviLin.Engine.PowerPoint.Footnotes.FootnoteOptions
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

''' <summary>
''' Operation used to refresh footnotes
''' </summary>
Public Class RefreshFootnotes
    Implements IAgendaOperation

    Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation

    Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
        _presentation = presentation
    End Sub

    ''' <inheritdoc />
    Public ReadOnly Property Label As String Implements IAgendaOperation.Label
        Get
            Return Common.Language.Messages.PowerPoint.Toc.Refresh.UpdatingFootnotes
        End Get
    End Property

    ''' <inheritdoc />
    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher,
                       Optional statusDisplay As IStatusDisplay = Nothing) _
        Implements IAgendaOperation.Execute
        ' Options are read at execution time, so a change made after construction still decides
        ' which branch runs.
        If GetFootnoteOptions(_presentation).Enabled Then
            PowerPoint.Footnotes.FootnoteModule.UpdateFootnotes(_presentation.Slides)
        Else
            ' Slides are gathered into a list first, then each slide's footnote shape is deleted
            ' if one is found; slides without one are left untouched.
            Dim listOfSlide = _presentation.Slides.ToList()
            listOfSlide.ForEach(Sub(slide)
                                    Dim shape = PowerPoint.Footnotes.FootnoteModule.GetFootnoteShape(slide)
                                    If Not shape Is Nothing Then
                                        shape.Delete()
                                    End If
                                End Sub)
        End If
        
    End Sub
End Class
