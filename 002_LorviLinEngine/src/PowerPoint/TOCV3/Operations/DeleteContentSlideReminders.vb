' Removes every given reminder shape from the presentation's slides by asking each ReminderShape
' to delete itself against the shared presentation item.
Imports LorviLin.Common.Extensions

Namespace PowerPoint.TOCV3.Operations

Public Class DeleteContentSlideReminders
    Implements IAgendaOperation

    Private ReadOnly _presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem
    Private ReadOnly _reminderShapes As IEnumerable(Of PowerpointToolbox.TOCV3.ReminderShape)

    ''' <summary>
    ''' Nothing, so this step supplies no status text.
    ''' </summary>
    Public ReadOnly Property Label As String = Nothing Implements IAgendaOperation.Label

    Public Sub New(presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem,
                   reminderShapes As IEnumerable(Of PowerpointToolbox.TOCV3.ReminderShape))
        _presentationAsTocItem = presentationAsTocItem
        _reminderShapes = reminderShapes
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute

        ' Goes through the reminders in sequence order; if the sequence is empty, nothing is
        ' deleted.
        _reminderShapes.ForEach(AddressOf DeleteFromSlides)

    End Sub

    Private Sub DeleteFromSlides(reminder As PowerpointToolbox.TOCV3.ReminderShape)
        reminder.DeleteFromSlides(_presentationAsTocItem)
    End Sub

End Class

End Namespace
