' Contract over a pasted Word element: Delete, its Range, a test against a Selection, and an
' ExcelLink.ISelection context.
Option Explicit On
Option Strict On
Option Infer Off

Imports Microsoft.Office.Interop.Word

Namespace Word.ContextualMenu.Event.PastedShapeWrapper
Public Interface IPastedInlineElement

  Sub Delete()

  Function GetRange() As Range

  Function IsSelected(selection As Selection) As Boolean

  Function GetSelectionContext() As ExcelLink.ISelection

End Interface

End Namespace
