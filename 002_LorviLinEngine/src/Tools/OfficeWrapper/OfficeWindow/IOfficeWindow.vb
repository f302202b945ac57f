' An Office window with a key object, its native HWND handle, and its left, top, width and height.
Namespace Tools.OfficeWrapper.OfficeWindow
Public Interface IOfficeWindow
    ReadOnly Property Key As Object
    ReadOnly Property HWND As IntPtr
    ReadOnly Property Left As Single
    ReadOnly Property Top As Single
    ReadOnly Property Width As Single
    ReadOnly Property Height As Single
End Interface
End Namespace
