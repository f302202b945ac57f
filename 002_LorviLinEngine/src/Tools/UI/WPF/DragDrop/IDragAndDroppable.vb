Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows

Namespace Tools.UI.WPF.DragDrop
Public Interface IDragAndDroppable(Of TUIView As System.Windows.Controls.ItemsControl, TSource, TDestination)

  ''' <summary>
  ''' The control the drag starts from and the mouse positions are taken in.
  ''' </summary>
  ReadOnly Property InputElement As TUIView

  ''' <summary>
  ''' Resolves the drop target from the element under the pointer.
  ''' </summary>
  Function GetNearestDestination(originalSource As UIElement) As TDestination

  Function IsMoveValid(source As TSource, destination As TDestination) As Boolean

  ''' <summary>
  ''' True when the source cannot be dragged at all, whatever the destination.
  ''' </summary>
  Function CannotBeMoved(source As TSource) As Boolean

  Sub MoveItem(source As TSource, destination As TDestination)

  Function SelectedItem() As TSource

  Function SelectedValue() As Object

End Interface
End Namespace
