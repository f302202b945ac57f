Namespace Tools.WindowsAPI.ClipboardAPI.Serialization
''' <summary> Pastes a serialized shape on the active Excel sheet. </summary>
Public Class ExcelShapeSerializer
    Public Shared Sub DeserializeAndPaste(shapeBytes As Byte(), type As ShapeSerializer.SupportedTypes)
        ShapeSerializer.DeserializeAndPaste(shapeBytes, type,
                                            Function()
                                                Engine.Excel.Application.ActiveSheet.Paste()
                                                Return True
                                            End Function)
    End Sub
End Class
End Namespace
