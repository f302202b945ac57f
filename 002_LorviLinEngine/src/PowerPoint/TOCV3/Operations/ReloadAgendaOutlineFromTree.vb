Imports LorviLin.Engine.PowerpointToolbox.TOCV3.UI.Navigation

Namespace PowerPoint.TOCV3.Operations
''' <summary>
''' Agenda step that reloads the agenda outline pane from the refreshed agenda tree. The pane does
''' nothing while it is not shown. Its Label is Nothing.
''' </summary>
Public Class ReloadAgendaOutlineFromTree
    Implements IAgendaOperation

    Public ReadOnly Property Label As String = Nothing Implements IAgendaOperation.Label

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        NavigationForm.GetInstance.ReloadTocTree()
    End Sub
End Class
End Namespace
