' Describes a labelled agenda operation run with a UI dispatcher; the IStatusDisplay argument is
' optional and defaults to Nothing.
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.TOCV3.Operations
Public Interface IAgendaOperation
    ReadOnly Property Label As String

    Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As IStatusDisplay = Nothing)
End Interface
End Namespace
