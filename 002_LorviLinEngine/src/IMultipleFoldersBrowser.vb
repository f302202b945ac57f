''' <summary>
''' Contract for picking several folders, starting at initialPath, returned as a sequence of paths.
''' </summary>
Public Interface IMultipleFoldersBrowser
    Function BrowseMultiplePaths(initialPath As String) As IEnumerable(Of String)
End Interface
