' Moves clipboard contents to and from raw byte arrays keyed by a format name. The serialize
' methods run a caller's copy action and the following read inside one
' ClipboardWrapper.CopyPasteFunction call. Reads go through ReadFirstAvailable, which tries
' formats in the given order and throws ClipboardInvalidDataException when none yields usable
' bytes. Write places bytes on the clipboard under one format.
Imports System.IO
Imports LorviLin.Common.Logging

Namespace Tools.WindowsAPI.ClipboardAPI.Serialization
Public Class ClipboardSerializer
    Public Shared Function Serialize(copyAction As Action, format As String) As Byte()
        Using mem = ClipboardWrapper.CopyPasteFunction(Function()
                                                           copyAction.Invoke()
                                                           Return Read(format)
                                                       End Function)
            Return mem.ToArray()
        End Using
    End Function

    ''' <summary> Serializes from one of the formats that are passed as parameter, by order.
    ''' Returns a tuple containing the serialized bytes and the format used.</summary>
    Public Shared Function SerializeInFirstAvailableFormat(copyAction As Action, formats As String()) As (Byte(), String)
        Return ClipboardWrapper.CopyPasteFunction(Function()
                                                      copyAction.Invoke()
                                                      Dim result = ReadFirstAvailable(formats)
                                                      ' The stream is disposed inside the function, so
                                                      ' callers get a copied array together with the
                                                      ' format that matched.
                                                      Using mem = result.Item1
                                                          Return (mem.ToArray(), result.Item2)
                                                      End Using
                                                  End Function)
    End Function

    Public Shared Function Read(format As String) As MemoryStream
        Return ReadFirstAvailable({format}).Item1
    End Function

    Private Shared Function ReadFirstAvailable(formats As String()) As (MemoryStream, String)
        For Each format As String In formats
            ' A missing format yields Nothing, which the validity check rejects; data of another
            ' type makes this cast throw instead of moving on to the next format.
            Dim mem = CType(Clipboard.GetData(format), MemoryStream)
            If IsMemoryStreamValid(mem) Then
                Return (mem, format)
            End If
        Next

        Dim message = $"Tried to read any of the following formats in clipboard and failed: {String.Join(" ", formats)}"
        Dim availableFormats = GetAvailableClipboardFormats()
        ' The list of present formats is added only when it could be read, since
        ' GetAvailableClipboardFormats returns an empty string on any failure.
        If Not String.IsNullOrEmpty(availableFormats) Then
            Log.Error($"{message}\nAvailable formats in clipboard: {availableFormats}")
        Else
            Log.Error(message)
        End If
        Throw New ClipboardInvalidDataException(message)
    End Function

    Private Shared Function GetAvailableClipboardFormats() As String
        Try
            Dim clip = Clipboard.GetDataObject()
            Dim formats As String() = clip.GetFormats()
            Return String.Join(", ", formats)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function IsMemoryStreamValid(mem As MemoryStream) As Boolean
        ' Valid means non-empty with at least one non-zero byte: {0,0,0} is rejected, {0,1}
        ' accepted.
        Return mem IsNot Nothing AndAlso mem.ToArray().Length <> 0 AndAlso mem.ToArray().Any(Function(b) b <> &H0)
    End Function

    Public Shared Sub Write(bytes As Byte(), format As String)
        Using mem = New MemoryStream(bytes)
            Dim obj = New DataObject()
            ' Passing False turns off automatic conversion, so the data is offered only under the
            ' given format name.
            obj.SetData(format, False, mem)
            ClipboardWrapper.SetDataObject(obj)
        End Using
    End Sub
End Class
End Namespace
