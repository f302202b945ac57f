''' <summary>
''' Contract for picking several files, starting at initialPath, returned as a sequence of paths.
''' </summary>
Public Interface IMultipleFilesBrowser
    Function BrowseMultiplePaths(initialPath As String) As IEnumerable(Of String)
End Interface
