' Turns PowerPoint's DocumentWindows collection into a typed sequence that is read lazily, one
' window per step of enumeration.
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions.PowerPoint
Public Module PptDocumentWindowsExtensions
    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function ToList(windows As DocumentWindows) As IEnumerable(Of DocumentWindow)
        For Each window In windows
            ' Each element is cast directly, so an item that is not a DocumentWindow would throw
            ' during iteration.
            Yield DirectCast(window, DocumentWindow)
        Next
    End Function
End Module
End Namespace
