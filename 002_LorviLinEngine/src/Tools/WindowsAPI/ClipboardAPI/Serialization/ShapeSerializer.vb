Namespace Tools.WindowsAPI.ClipboardAPI.Serialization
''' <summary>
''' Keeps a copied shape as the bytes of one clipboard format, and puts them back on the clipboard
''' for a paste. The type tells which format the bytes are in.
''' </summary>
Public Class ShapeSerializer
    Public Enum SupportedTypes
        Standard
        Table
    End Enum

    ' Tables are read first: a copied table is also offered in the drawing format.
    Private Const TableFormat As String = "Art::Table ClipFormat"
    Private Const StandardFormat As String = "Art::GVML ClipFormat"

    Public Shared Function CopyAndSerialize(copyAction As Action) As (Byte(), SupportedTypes)
        Dim result = ClipboardSerializer.SerializeInFirstAvailableFormat(copyAction, {TableFormat, StandardFormat})
        Return (result.Item1, If(result.Item2 = TableFormat, SupportedTypes.Table, SupportedTypes.Standard))
    End Function

    Public Shared Function Serialize(copyAction As Action, type As SupportedTypes) As Byte()
        Return ClipboardSerializer.Serialize(copyAction, FormatOf(type))
    End Function

    ''' <summary> Writes the bytes back on the clipboard and runs the paste, tried again together. </summary>
    Public Shared Function DeserializeAndPaste(Of T)(shapeBytes As Byte(), type As SupportedTypes, pasteFunction As Func(Of T)) As T
        Return ClipboardWrapper.CopyPasteFunction(Function()
                                                      ClipboardSerializer.Write(shapeBytes, FormatOf(type))
                                                      Return pasteFunction()
                                                  End Function)
    End Function

    Private Shared Function FormatOf(type As SupportedTypes) As String
        Return If(type = SupportedTypes.Table, TableFormat, StandardFormat)
    End Function
End Class
End Namespace
