Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker

Namespace PowerPoint.TOCV3.Operations
''' <summary>
''' Agenda step, run first, that takes the locked-slide watermarks off the presentation so that the
''' agenda neither copies nor lists them. Its Label is Nothing.
''' </summary>
Public Class RemoveLockedSlideWatermarks
    Implements IAgendaOperation

    Private ReadOnly _presentation As Presentation
    Private ReadOnly _lockedSlideWatermarker As ILockedSlideWatermarker

    Public ReadOnly Property Label As String = Nothing Implements IAgendaOperation.Label

    Public Sub New(presentation As Presentation, lockedSlideWatermarker As ILockedSlideWatermarker)
        _presentation = presentation
        _lockedSlideWatermarker = lockedSlideWatermarker
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        _lockedSlideWatermarker.RemovePresentationWatermarks(_presentation)
    End Sub
End Class
End Namespace
