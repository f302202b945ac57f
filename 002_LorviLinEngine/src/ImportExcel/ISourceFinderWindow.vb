' Declares a window that exposes its native handle and can center itself on its parent.
Namespace ImportExcel
Public Interface ISourceFinderWindow

    Function GetHandle() As IntPtr
    Sub CenterToParentWindow()

End Interface
End Namespace
