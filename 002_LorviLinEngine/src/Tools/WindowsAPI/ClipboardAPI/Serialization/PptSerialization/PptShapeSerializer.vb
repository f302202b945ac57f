Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization
''' <summary>
''' PowerPoint shapes to bytes and back, through the clipboard's Office drawing format.
''' </summary>
Public Class PptShapeSerializer
    Private Const ShapeFormat As String = "Art::GVML ClipFormat"

    Public Function Serialize(shape As Shape) As Byte()
        Return ClipboardSerializer.Serialize(AddressOf shape.Copy, ShapeFormat)
    End Function

    ''' <summary>Puts the bytes on the clipboard and pastes them on the slide; returns the first pasted shape.</summary>
    Public Shared Function DeserializeAndPaste(slide As Slide, data As Byte()) As Shape
        Return ClipboardWrapper.CopyPasteFunction(Function()
                                                      ClipboardSerializer.Write(data, ShapeFormat)
                                                      Return slide.Shapes.Paste()(1)
                                                  End Function)
    End Function

    ''' <summary>A copy of every format now on the clipboard, kept after the clipboard changes.</summary>
    Public Shared Function ReadAndConvertToDataObject() As System.Windows.Forms.IDataObject
        Dim source = Clipboard.GetDataObject()
        Dim copy = New DataObject()
        For Each format As String In source.GetFormats(False)
            Dim data = source.GetData(format, False)
            If data IsNot Nothing Then copy.SetData(format, False, data)
        Next
        Return copy
    End Function
End Class
End Namespace
