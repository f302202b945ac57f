' Hook type IDs for the Windows SetWindowsHookEx API, with the platform's numeric values: for
' example 7 for WH_MOUSE, 14 for WH_MOUSE_LL and -1 for WH_MSGFILTER.
Namespace Tools.MouseAndKeyboard
Public Enum WindowsHook
    WH_CALLWNDPROC = 4
    WH_CALLWNDPROCRET = 12
    WH_CBT = 5
    WH_DEBUG = 9
    WH_FOREGROUNDIDLE = 11
    WH_GETMESSAGE = 3
    WH_JOURNALPLAYBACK = 1
    WH_JOURNALRECORD = 0
    WH_KEYBOARD = 2
    WH_KEYBOARD_LL = 13
    WH_MOUSE = 7
    WH_MOUSE_LL = 14
    WH_MSGFILTER = -1
    WH_SHELL = 10
    WH_SYSMSGFILTER = 6
End Enum
End Namespace
