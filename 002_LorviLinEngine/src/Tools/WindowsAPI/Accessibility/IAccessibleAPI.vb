Imports Microsoft.Office.Core

Namespace Tools.WindowsAPI.Accessibility
    ''' <summary>
    ''' The accessible objects behind the Windows events (WinEvents) a hook receives.
    ''' </summary>
    Public NotInheritable Class IAccessibleAPI
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The object that raised the event, or Nothing when Windows gives none. For a child that
        ''' is a simple element, this is the object that holds it.
        ''' </summary>
        Public Shared Function TryGetAccessibleEventObject(eventType As Integer, hwnd As IntPtr, idObject As UInteger, idChild As UInteger) As IAccessible
            Dim accessible As Object = Nothing
            Dim child As Object = Nothing
            If NativeAPI.AccessibleObjectFromEvent(hwnd, idObject, idChild, accessible, child) <> 0 Then Return Nothing
            Return TryCast(accessible, IAccessible)
        End Function
    End Class
End Namespace
