' Wraps a pasted Word table with the selection context recorded before the paste and exposes the
' same operations as the inline-shape wrapper; selection checks go through the table's IsSelected
' extension.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Word.ContextualMenu.ExcelLink

Namespace Word.ContextualMenu.Event.PastedShapeWrapper
  Public Class PastedTable
    Implements IPastedInlineElement

    Private ReadOnly _table As Table
    Private ReadOnly _selection As ISelection

    Public Sub New(table As Table, selection As ISelection)
      _table = table
      _selection = selection
    End Sub

    Public Sub Delete() Implements IPastedInlineElement.Delete
      _table.Delete()
    End Sub

    Public Function GetRange() As Range Implements IPastedInlineElement.GetRange
      Return _table.Range
    End Function

    Public Function IsSelected(selection As Selection) As Boolean Implements IPastedInlineElement.IsSelected
      Return _table.IsSelected(selection)
    End Function

    Public Function GetSelectionContext() As ISelection Implements IPastedInlineElement.GetSelectionContext
      Return _selection
    End Function
  End Class
End Namespace
