' Detects that a Word paste added exactly one inline shape and reports it, then reports when that
' shape is selected again. The class acts as both event source and processor: Initialize
' subscribes it to BeforePaste and SelectionChanged and hooks clipboard changes. On BeforePaste it
' takes a snapshot of the document's inline shapes and of the selection. The next SelectionChanged
' compares shapes by EditID against that snapshot; if exactly one is new, it wraps that shape with
' the earlier selection and dispatches InlineElementPasted. A new paste or a clipboard change
' forgets the remembered shape.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common.[Event]
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports LorviLin.Engine.Word.ContextualMenu.[Event].PastedShapeWrapper
Imports LorviLin.Engine.Word.ContextualMenu.ExcelLink

Namespace Word.ContextualMenu.Event.EventSources
Public Class InlineShapePastedEventSource
    Implements IEventSource
    Implements IEventProcessor

    Private ReadOnly _application As Application
    Private ReadOnly _eventDispatcher As IEventDispatcher
    Private ReadOnly _selectionFactory As SelectionFactory
    Private ReadOnly _notifyClipboardChanged As INotifyClipboardChanged

    ''' <summary>
    ''' Non-Nothing only between a BeforePaste and the next selection change that gets past the
    ''' pasted-shape check, marking a comparison as pending.
    ''' </summary>
    Private _inlineShapesBeforePaste As List(Of InlineShape)
    Private _selectionBeforePaste As ExcelLink.ISelection
    ''' <summary>
    ''' Kept so later selection changes can be matched against it; once cleared, selecting the shape
    ''' no longer raises LastPastedInlineElementSelected.
    ''' </summary>
    Private _lastPastedInlineShape As PastedInlineShape

    Public Sub New(application As Application, eventDispatcher As IEventDispatcher, selectionFactory As SelectionFactory, notifyClipboardChanged As INotifyClipboardChanged)
        _application = application
        _eventDispatcher = eventDispatcher
        _selectionFactory = selectionFactory
        _notifyClipboardChanged = notifyClipboardChanged

    End Sub

    Public Sub Initialize() Implements IEventSource.Initialize, IEventProcessor.Initialize
        _eventDispatcher.Subscribe(Of BeforePaste)(Me)
        _eventDispatcher.Subscribe(Of SelectionChanged)(Me)
        AddHandler _notifyClipboardChanged.ClipboardChanged, AddressOf ForgetLastPastedInlineShape
    End Sub


    Private Sub ForgetLastPastedInlineShape()
        _lastPastedInlineShape = Nothing
    End Sub


    ''' <summary>
    ''' Always reads the active window's selection, so the snapshot belongs to whichever document is
    ''' active at paste time.
    ''' </summary>
    Private Sub OnBeforePaste()

        Dim currentSelection As Selection = _application.ActiveWindow.Selection
        _inlineShapesBeforePaste = currentSelection.Document.GetInlineShapes()
        _selectionBeforePaste = _selectionFactory.Create(currentSelection)
        ForgetLastPastedInlineShape()
    End Sub

    Private Sub OnSelectionChanged(selection As Selection)
        ' The null-conditional yields Nothing when no shape is remembered, which If treats as
        ' False. A match returns early and leaves any pending snapshot untouched.
        If (_lastPastedInlineShape?.IsSelected(selection)) Then
            _eventDispatcher.Dispatch(New LastPastedInlineElementSelected(_lastPastedInlineShape))
            Return
        End If

        If (_inlineShapesBeforePaste Is Nothing) Then
            Return
        End If

        Dim newInlineShapes As List(Of InlineShape) = selection.Document.GetInlineShapes()

        ' Each new shape is checked against every old one. If the EditIDs before are {1,2} and
        ' after are {1,2,3}, exactly one shape (3) counts as added; a paste adding 3 and 4 gives
        ' two, and nothing is dispatched.
        Dim addedInlineShapes As List(Of InlineShape) = newInlineShapes.Where(
            Function(newShape As InlineShape) As Boolean
                ' Keep shapes whose EditID did not exist before the paste
                Return Not _inlineShapesBeforePaste.Any(
                        Function(oldShape As InlineShape) As Boolean
                            Return oldShape.EditID = newShape.EditID
                        End Function)
            End Function).ToList()

        If (addedInlineShapes.Count = 1) Then
            _lastPastedInlineShape = New PastedInlineShape(addedInlineShapes.First(), _selectionBeforePaste)
            _eventDispatcher.Dispatch(New InlineElementPasted(_lastPastedInlineShape))
        End If

        ' Cleared whether or not a shape was found, so only the first selection change after a
        ' paste is examined.
        _inlineShapesBeforePaste = Nothing

    End Sub

    Public Sub Process(e As IEvent) Implements IEventProcessor.Process

        Select Case e.GetType()

            Case GetType(SelectionChanged)
                Dim selectionChanged = DirectCast(e, SelectionChanged)
                OnSelectionChanged(selectionChanged.Selection)

            Case GetType(BeforePaste)
                OnBeforePaste()

            Case Else
                ' Only BeforePaste and SelectionChanged are subscribed in Initialize; any other
                ' event type reaching here is rejected.
                Throw New ArgumentException("e")
        End Select

    End Sub


End Class
End Namespace
