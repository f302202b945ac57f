''' <summary>
''' Contract for picking one file from initialPath; returns that path as a String.
''' </summary>
Public Interface ISingleFileBrowser
    Function BrowseSinglePath(initialPath As String) As String
End Interface
