' Clears the presentation's hard-refresh mark through its TOC item and supplies no status label.
Namespace PowerPoint.TOCV3.Operations
Public Class UnmarkPresentationForHardRefresh
    Implements IAgendaOperation

    Private ReadOnly _presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem
    Public ReadOnly Property Label As String = Nothing Implements IAgendaOperation.Label

    Public Sub New(presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem)
        _presentationAsTocItem = presentationAsTocItem
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        ' Leaves only the mark itself to IPresentationAsTocItem; this step performs no slide
        ' changes of its own.
        _presentationAsTocItem.UnmarkForHardRefresh()
    End Sub
End Class
End Namespace
