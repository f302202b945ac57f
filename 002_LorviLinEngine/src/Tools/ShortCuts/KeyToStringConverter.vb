Imports System.Runtime.InteropServices
Imports System.Text

Namespace Tools.ShortCuts
    ''' <summary>
    ''' Reads the text a virtual key gives on the current keyboard layout.
    ''' </summary>
    Public NotInheritable Class KeyToStringConverter
        Private Const VK_SHIFT As Integer = &H10
        Private Const VK_CAPITAL As Integer = &H14
        Private Const KeyDown As Byte = &H80
        Private Const Toggled As Byte = &H1

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Nothing when the key gives no text (or is a dead key).
        ''' </summary>
        Public Shared Function VirtualCodeToString(vkCode As UInteger, shiftKeyState As ForcedKeyState) As String
            Dim keyboardState(255) As Byte
            If shiftKeyState = ForcedKeyState.Unspecified Then
                GetKeyboardState(keyboardState)
            Else
                Select Case shiftKeyState
                    Case ForcedKeyState.Down, ForcedKeyState.Forced
                        keyboardState(VK_SHIFT) = KeyDown
                    Case ForcedKeyState.Alphabet
                        keyboardState(VK_CAPITAL) = Toggled
                End Select
            End If

            Dim layout As IntPtr = GetKeyboardLayout(0)
            Dim scanCode As UInteger = MapVirtualKeyEx(vkCode, 0, layout)
            Dim buffer As New StringBuilder(8)
            Dim count As Integer = ToUnicodeEx(vkCode, scanCode, keyboardState, buffer, buffer.Capacity, 0, layout)
            If count < 0 Then
                ' A dead key stays in the layout's buffer: a second call clears it.
                ToUnicodeEx(vkCode, scanCode, keyboardState, buffer, buffer.Capacity, 0, layout)
                Return Nothing
            End If
            If count = 0 Then Return Nothing
            Return buffer.ToString(0, Math.Min(count, buffer.Length))
        End Function

        <DllImport("user32.dll")>
        Private Shared Function GetKeyboardState(lpKeyState As Byte()) As Boolean
        End Function

        <DllImport("user32.dll")>
        Private Shared Function GetKeyboardLayout(idThread As UInteger) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Private Shared Function MapVirtualKeyEx(uCode As UInteger, uMapType As UInteger, dwhkl As IntPtr) As UInteger
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function ToUnicodeEx(wVirtKey As UInteger, wScanCode As UInteger, lpKeyState As Byte(), <Out> pwszBuff As StringBuilder, cchBuff As Integer, wFlags As UInteger, dwhkl As IntPtr) As Integer
        End Function
    End Class
End Namespace
