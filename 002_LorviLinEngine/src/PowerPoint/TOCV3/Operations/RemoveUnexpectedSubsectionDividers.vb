Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.Operations
''' <summary>
''' Agenda step that deletes the subsection divider slides left in the deck while the template
''' gives subsections no divider at all: the last one first, moving the agenda items that followed
''' each deleted slide back by one. Its Label is Nothing.
''' </summary>
Public Class RemoveUnexpectedSubsectionDividers
    Implements IAgendaOperation

    Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem

    Public ReadOnly Property Label As String = Nothing Implements IAgendaOperation.Label

    Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
        _presentationAsTocItem = presentationAsTocItem
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        If _presentationAsTocItem.tocOptions.SubSectionsCanHaveSlide Then Return

        Dim unexpectedDividers = _presentationAsTocItem.SubSectionsWithDivider.
            OrderByDescending(Function(kvp) kvp.Value.currentSlideIndex).ToList()
        For Each divider In unexpectedDividers
            Dim deletedSlideIndex = divider.Value.currentSlideIndex
            _presentationAsTocItem.Pres.Slides(deletedSlideIndex).Delete()
            _presentationAsTocItem.SubSectionsWithDivider.Remove(divider.Key)
            For Each tocItem In _presentationAsTocItem.TocItems.Where(Function(item) item.currentSlideIndex > deletedSlideIndex)
                tocItem.currentSlideIndex -= 1
            Next
        Next
    End Sub
End Class
End Namespace
