' Wraps one mouse hook notification: its type, the marshalled MouseHookStruct and the local time
' it was captured. From builds an event from the raw hook arguments. IsDuplicateOf lets a caller
' recognise the same notification delivered twice within 500 ms.
Imports System.Runtime.InteropServices

Namespace Tools.MouseAndKeyboard.MouseHooks
    Friend Class MouseEvent

        Public ReadOnly Property [Type] As MouseInputNotifications
        Public ReadOnly Property Info As MouseHookStruct
        Private ReadOnly Property Time As DateTime
        Private Shared ReadOnly Property TimeForDoubleFiring As TimeSpan = TimeSpan.FromMilliseconds(500)

        Private Sub New(ByVal notificationType As MouseInputNotifications, ByVal hookInfo As MouseHookStruct)
            Me.Type = notificationType
            Me.Info = hookInfo
            Time = DateTime.Now
        End Sub

        Public Shared Function [From](ByVal wParam As IntPtr, ByVal lparam As IntPtr) As MouseEvent
            Try
                Dim myType As MouseInputNotifications = CType(CInt(wParam), MouseInputNotifications)
                ' Any failure in the cast or the marshalling is swallowed and yields Nothing, so
                ' callers receive a null event instead of an exception inside the hook callback.
                Return New MouseEvent(myType, CType(Marshal.PtrToStructure(lparam, GetType(MouseHookStruct)), MouseHookStruct))
            Catch
                Return Nothing
            End Try
        End Function

        Public Function IsDuplicateOf(ByVal other As MouseEvent) As Boolean
            ' Duration makes the order of the two events irrelevant. Equal type and Info captured
            ' 300 ms apart count as duplicates, while the same pair 600 ms apart does not.
            Return other IsNot Nothing AndAlso [Type] = other.Type AndAlso Info.Equals(other.Info) AndAlso (Time - other.Time).Duration() < TimeForDoubleFiring
        End Function
    End Class
End Namespace
