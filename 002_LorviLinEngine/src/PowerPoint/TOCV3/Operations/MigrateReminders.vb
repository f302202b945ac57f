' Hands the reminder shape dictionary to a RemindersMigrator, which decides on its own whether
' anything needs migrating.
Namespace PowerPoint.TOCV3.Operations
Public Class MigrateReminders
    Implements IAgendaOperation
    Private ReadOnly _remindersMigrator As RemindersMigrator
    Private ReadOnly _reminderShapes As Dictionary(Of String, PowerpointToolbox.TOCV3.ReminderShape)

    Public Sub New(remindersMigrator As RemindersMigrator, reminderShapes As Dictionary(Of String, PowerpointToolbox.TOCV3.ReminderShape))
        _remindersMigrator = remindersMigrator
        _reminderShapes = reminderShapes
    End Sub

    ''' <summary>
    ''' Nothing, so this step supplies no status text.
    ''' </summary>
    Public ReadOnly Property Label As String = Nothing Implements IAgendaOperation.Label

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher,
                       Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        ' The dictionary is passed as it is, keyed by string, which is the same map the factory
        ' takes from TocShapes.ReminderShapes.
        _remindersMigrator.MigrateRemindersIfNeeded(_reminderShapes)
    End Sub
End Class
End Namespace
