' Lists the cells that depend on a root range, each as a node whose children are its own
' dependents. Addresses are qualified against the root range. A workbook prefix is added when the
' workbook differs from the root's, and a sheet prefix when only the sheet differs.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.SmartTrack

    Public Class DependentNode
        Inherits RangeNode
        Private ReadOnly _rootRange As Range

        Public Sub New(range As Range, rootRange As Range)
            ' Dependents have no parent node, and the base constructor fills _displayAddress
            ' before it is qualified here; range must be non-null.
            MyBase.New(range, Nothing)
            _rootRange = rootRange
            _displayAddress = AddWorkbookAndWorksheetName(_displayAddress)
        End Sub

        Private Function AddWorkbookAndWorksheetName(displayAddress As String) As String
            Dim sheet As Worksheet = Range.Worksheet
            Dim rootSheet As Worksheet = _rootRange.Worksheet
            Dim wb As Workbook = TryCast(sheet.Parent, Workbook)
            Dim rootWb As Workbook = TryCast(rootSheet.Parent, Workbook)
            ' Workbooks are compared by name. For example, a root in Book1/Sheet1 and a dependent
            ' at A1 on Sheet2 of the same book gives "Sheet2!A1", while Book2 gives
            ' "[Book2.xlsx]Sheet2!A1".
            If wb.Name <> rootWb.Name Then
                Return $"[{wb.Name}]{sheet.Name}!{displayAddress}"
            ElseIf sheet.Name <> rootSheet.Name Then
                Return $"{sheet.Name}!{displayAddress}"
            End If
            Return displayAddress
        End Function

        Protected Overrides Function GetChildren() As List(Of INode)
            If RangeNullOrDoesNotExists(Range) Then Return New List(Of INode)
            ' The original root is passed down, so every level is qualified against the starting
            ' range and not against its immediate parent.
            Return DependentNodeProvider.GetNodes(Range, _rootRange)
        End Function
    End Class

End Namespace
