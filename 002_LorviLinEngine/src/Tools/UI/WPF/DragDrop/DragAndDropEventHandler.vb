Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.UI.WPF

Namespace Tools.UI.WPF.DragDrop
''' <summary>
''' This class can be used to attach drag and drop events to a listbox.
''' </summary>
Public Class DragAndDropEventHandler(Of TUIView As ItemsControl, TSource, TDestination)
    ''' <summary>
    ''' Set only by a left-button press; a drag can start only while this holds a value.
    ''' </summary>
    Dim _lastMouseDown As Point?
    Dim _source As TSource
    Dim _dropDestination As TDestination
    ReadOnly _controlWithDragAndDrop As IDragAndDroppable(Of TUIView, TSource, TDestination)

    Public Sub New(ByVal controlWithDragAndDrop As IDragAndDroppable(Of TUIView, TSource, TDestination))
        _controlWithDragAndDrop = controlWithDragAndDrop
        _lastMouseDown = Nothing
    End Sub

    ''' <summary>
    ''' Ensures no drop is perceived by the drag and drop framework when an element is dragged outside of parent
    ''' scope
    ''' </summary>
    Public Sub OnDragLeave(ByVal dragEventArgs As DragEventArgs)

            ' Leaving the control never counts as a drop target.
            dragEventArgs.Effects = DragDropEffects.None

    End Sub

    Public Sub OnMouseDown(mouseButtonEventArgs As MouseButtonEventArgs)
        If mouseButtonEventArgs.ChangedButton = MouseButton.Left Then
            _lastMouseDown = mouseButtonEventArgs.GetPosition(_controlWithDragAndDrop.InputElement)
        Else
            _lastMouseDown = Nothing
        End If
    End Sub

    Public Sub OnDrop(ByVal dragEventArgs As DragEventArgs)
        ' Starts as no effect and is marked handled; only a found destination plus a dragged item
        ' turns it into Move.
        dragEventArgs.Effects = DragDropEffects.None
        dragEventArgs.Handled = True
        Dim dropDestination = _controlWithDragAndDrop.GetNearestDestination(TryCast(dragEventArgs.OriginalSource, UIElement))
        If dropDestination IsNot Nothing AndAlso _source IsNot Nothing Then
            ' If you've dropped an item into a valid place and there's a selection on screen...
            _dropDestination = dropDestination
            dragEventArgs.Effects = DragDropEffects.Move
        End If
    End Sub

    Public Sub OnDragOver(ByVal dragEventArgs As DragEventArgs)
        ' Reset on every drag-over so the cursor shows Move only over a destination that
        ' IsMoveValid accepts.
        dragEventArgs.Effects = DragDropEffects.None
        dragEventArgs.Handled = True

        'Verify that this is a valid drop
        Dim currentPosition As Point = dragEventArgs.GetPosition(_controlWithDragAndDrop.InputElement)
        If IsUserDragging(currentPosition) Then
            Dim dropDestination = _controlWithDragAndDrop.GetNearestDestination(TryCast(dragEventArgs.OriginalSource, UIElement))
            If _controlWithDragAndDrop.IsMoveValid(_source, dropDestination) Then
                dragEventArgs.Effects = DragDropEffects.Move
            End If
        End If
    End Sub

    Public Sub OnMouseMove(mouseEventArgs As MouseEventArgs)
        If mouseEventArgs.LeftButton <> Input.MouseButtonState.Pressed Then
            ' A released button cancels any armed drag, so a later move without a new press starts
            ' nothing.
            _lastMouseDown = Nothing
            Return
        End If

        'Verify that this is a valid drag and then initialize the drag
        Dim currentPosition As Point = mouseEventArgs.GetPosition(_controlWithDragAndDrop.InputElement)
        If IsUserDragging(currentPosition) Then

            ' Captured at drag start; OnDragOver and OnDrop read it while DoDragDrop runs.
            _source = _controlWithDragAndDrop.SelectedItem
            If _source Is Nothing Then
                Return
            End If

            If _controlWithDragAndDrop.CannotBeMoved(_source) Then
                Return
            End If

            ' Blocks until the drop ends; OnDrop runs meanwhile and may set _dropDestination.
            Dim finalDropEffect As DragDropEffects = GetFinalDropEffect()

            'Dropping the item to an invalid location should have no effect
            If _dropDestination IsNot Nothing AndAlso finalDropEffect = DragDropEffects.Move Then
                Move()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Instantiates an overlay (a transparent Window where mouse events are not listened by virtue of a NoDrop DragDropEffect convention)
    ''' and starts the drag and drop process
    ''' </summary>
    Private Function GetFinalDropEffect() As DragDropEffects
        ' Using closes the overlay once DoDragDrop returns, also when it throws.
        Using CreateNoDropOverlay()
            Return System.Windows.DragDrop.DoDragDrop(_controlWithDragAndDrop.InputElement,
                                       _controlWithDragAndDrop.SelectedValue(),
                                       DragDropEffects.Move)
        End Using
    End Function

    Private Shared Function CreateNoDropOverlay() As RectangleNoDropOverlay
        Dim overlay = New WPF.RectangleNoDropOverlay
        ' When no host application matches, the overlay is returned without being shown.
        If Engine.IsExcel Then
            overlay.Show(Engine.Excel.Application.ActiveWorkbook)
        ElseIf Engine.IsPowerPoint Then
            overlay.Show(Engine.PowerPoint.Application.ActivePresentation)
        ElseIf Engine.IsWord Then
            overlay.Show(Engine.Word.Application.ActiveDocument)
        End If

        Return overlay
    End Function

    Private Sub Move()
        If _controlWithDragAndDrop.IsMoveValid(_source, _dropDestination) Then
            Try
                _controlWithDragAndDrop.MoveItem(_source, _dropDestination)
            Finally
                _dropDestination = Nothing
                _source = Nothing
            End Try
        End If
    End Sub

    Private Function IsUserDragging(currentPosition As Point) As Boolean
        If Not _lastMouseDown.HasValue OrElse Not _lastMouseDown.HasValue Then
            Return False
        End If
        Return DragAndDropHelper.HasMouseMovedFromOriginalPosition(currentPosition, _lastMouseDown.Value)
    End Function

End Class
End Namespace
