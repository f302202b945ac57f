' Shows one sheet's slice of a 3D reference. The sheet name is prefixed to the address only when
' it differs from the precedent's own sheet.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis

Namespace ExcelToolbox.Modeling.SmartTrack
    Public Class ThreeDRangeNode
        Inherits RangeNode

        Public Sub New(range As Range, parentNode As INode, precedent As Precedent)
            MyBase.New(range, parentNode)
            Dim rangeSheet As Worksheet = range.Worksheet
            Dim precedentSheet As Worksheet = precedent.ParentWorksheet
            ' For example, a precedent on Sheet1 and a slice at B2 on Sheet3 displays "Sheet3!B2";
            ' range must be non-null here.
            If rangeSheet.Name <> precedentSheet.Name Then
                _displayAddress = $"{rangeSheet.Name}!{_displayAddress}"
            End If
        End Sub
    End Class
End Namespace
