' Updates reminders and subsection markers through the algorithm's reminder DAL. It gives that DAL
' the whole TocShapes set rather than a single dictionary, and it reports the localized "updating
' reminders" label.
Imports LorviLin.Common

Namespace PowerPoint.TOCV3.Operations
Public Class SpreadSectionNames
    Implements IAgendaOperation

    Private ReadOnly _algorithm As PowerpointToolbox.TOCV3.TOCalgorithm
    Private ReadOnly _tocShapes As PowerpointToolbox.TOCV3.TocShapes
    Private ReadOnly _forceUpdateOrHardRefresh As Boolean

    Public ReadOnly Property Label As String Implements IAgendaOperation.Label
        Get
            Return Language.Messages.PowerPoint.Toc.Refresh.UpdatingReminders
        End Get
    End Property

    Public Sub New(algorithm As PowerpointToolbox.TOCV3.TOCalgorithm,
                   tocShapes As PowerpointToolbox.TOCV3.TocShapes,
                   forceUpdateOrHardRefresh As Boolean)
        Me._algorithm = algorithm
        Me._tocShapes = tocShapes
        Me._forceUpdateOrHardRefresh = forceUpdateOrHardRefresh
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher,
                       Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        ' The factory does not wrap this step in Dispatched, so the uiDispatcher given to Execute
        ' is handed straight to the DAL.
        _algorithm.CustomReminderShapesDAL.UpdateRemindersAndSubSectionMarkers(_tocShapes, uiDispatcher, statusDisplay, _forceUpdateOrHardRefresh)
    End Sub
End Class
End Namespace
