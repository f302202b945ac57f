' Mouse hook data: a point with x and y, a window handle, a hit-test code and extra info, all held
' as Integer.
Namespace Tools.MouseAndKeyboard.MouseHooks
Public Structure MouseHookStruct
    Public pt As Point
    Public hwnd As Integer
    Public wHitTestCode As Integer
    Public dwExtraInfo As Integer
End Structure

Public Structure Point
    Public x As Integer
    Public y As Integer
End Structure
End Namespace
