' Lets callers test whether an Excel shape is a group by comparing its type with msoGroup.
Imports Microsoft.Office.Core

Namespace Tools.Extensions
Public Module ExcelShapeExtensions

    <System.Runtime.CompilerServices.Extension()>
    Public Function IsGroupedShape(shape As Microsoft.Office.Interop.Excel.Shape) As Boolean
        Return shape.Type = MsoShapeType.msoGroup
    End Function

End Module
End Namespace
