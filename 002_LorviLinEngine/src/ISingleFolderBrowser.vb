''' <summary>
''' Contract for picking one folder from initialPath; returns that path as a String.
''' </summary>
Public Interface ISingleFolderBrowser
    Function BrowseSinglePath(initialPath As String) As String
End Interface
