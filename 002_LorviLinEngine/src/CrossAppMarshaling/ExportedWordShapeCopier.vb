' Rebuilds a local IExportedWordShape from a late-bound object. GetExportedWordShapeCopy reads the
' object's ShapeType and looks up the matching private copier in a dictionary. That copier then
' wraps the object's InlineShape or Shape in a new ExportedWordInlineShape or
' ExportedWordFreeShape.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.ExportedData

Namespace CrossAppMarshaling
Friend Class ExportedWordShapeCopier

    Private Shared Function GetExportedWordInlineShapeCopy(exportedWordShape As Object) As IExportedWordShape
        ' This is a late-bound member read that is assigned to a typed Word InlineShape, so a
        ' missing member or a wrong type fails here, before the wrapper is built.
        Dim wordInlineShape As Microsoft.Office.Interop.Word.InlineShape = exportedWordShape.InlineShape

        Return New ExportedWordInlineShape(wordInlineShape)
    End Function

    Private Shared Function GetExportedWordFreeShapeCopy(exportedWordShape As Object) As IExportedWordShape
        Dim wordShape As Microsoft.Office.Interop.Word.Shape = exportedWordShape.Shape

        Return New ExportedWordFreeShape(wordShape)
    End Function

    Private Delegate Function GetExportedWordShapeCopyMethod(exportedWordShape As Object) As IExportedWordShape

    ''' <summary>
    ''' The dictionary is rebuilt on every call and only Inline and Free are keys, so any other
    ''' ShapeType reaches the NotSupportedException at the end.
    ''' </summary>
    Public Shared Function GetExportedWordShapeCopy(exportedWordShape As Object) As IExportedWordShape
        Dim shapeType As ExportedWordShapeType = exportedWordShape.ShapeType
        Dim exportedWordCopyList As New Dictionary(Of ExportedWordShapeType, GetExportedWordShapeCopyMethod)
        exportedWordCopyList.Add(ExportedWordShapeType.Inline, AddressOf GetExportedWordInlineShapeCopy)
        exportedWordCopyList.Add(ExportedWordShapeType.Free, AddressOf GetExportedWordFreeShapeCopy)
        If exportedWordCopyList.ContainsKey(shapeType) Then
            Return exportedWordCopyList(shapeType).Invoke(exportedWordShape)
        End If

        Throw New NotSupportedException()
    End Function

End Class
End Namespace
