' Turns virtual key codes into the key text stored in shortcuts and formats display text such as
' Ctrl+Alt+K. Key text comes from the layout-aware converter. Control characters and the space
' character are replaced by the WPF Key name so that such keys still get a distinguishable string.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging

Namespace Tools.ShortCuts
    Public Class ShortcutKeyText
        Private Const ShortCutTextFormat As String = "Ctrl+{0}+{1}"

        Private Shared ReadOnly ModifierTextKeys As Dictionary(Of Modifier, String) =
            New Dictionary(Of Modifier, String) From {
                {Modifier.Shift, Messages.Instance.Common.Shortcuts.ShiftKeyLabel},
                {Modifier.Alt, "Alt"}
        }

        Public Shared Function GetKeyString(key As System.Windows.Input.Key, Optional shiftKeyState As ForcedKeyState = ForcedKeyState.Unspecified) As String
            Dim keyCode = CUInt(System.Windows.Input.KeyInterop.VirtualKeyFromKey(key))
            Return GetKeyString(keyCode, shiftKeyState)
        End Function

        Public Shared Function GetKeyString(vkCode As UInteger, Optional shiftKeyState As ForcedKeyState = ForcedKeyState.Unspecified) As String
            Dim key = KeyToStringConverter.VirtualCodeToString(vkCode, shiftKeyState)

            If key Is Nothing Then
                Return Nothing
            End If

            ' kind of hack to distinguish, for example keyboard "b" or numpad 2 and keypad ",". Could be improved for other special characters.
            If key.Length = 1 AndAlso (Char.IsControl(key(0)) OrElse key = " ") Then
                key = System.Windows.Input.KeyInterop.KeyFromVirtualKey(CInt(vkCode)).ToString
            End If

            Log.Info($"Captured shortcut key '{key}'")

            Return key
        End Function

        Friend Shared Function GetKeyAndModifiersString(key As String, modifier As Modifier?) As String
            ' A missing key or modifier gives an empty string rather than partial text.
            If key Is Nothing OrElse modifier Is Nothing Then Return ""

            ' The Shift label is localized while Alt is fixed; for example, Alt with key "K"
            ' produces "Ctrl+Alt+K".
            Return String.Format(ShortCutTextFormat, ModifierTextKeys(modifier.Value), key)
        End Function
    End Class
End Namespace
