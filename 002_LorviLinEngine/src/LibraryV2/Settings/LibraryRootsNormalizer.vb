Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.Settings
    ''' <summary>
    ''' Cleans the library roots read from the settings sources.
    ''' </summary>
    Public Module LibraryRootsNormalizer

        ''' <summary>
        ''' Removes, in place, the roots without a path. A list that is Nothing is left as it is.
        ''' </summary>
        Public Sub FilterOutEmptyLibraryRoots(libraryRoots As List(Of LibraryRootSettings))
            libraryRoots?.RemoveAll(Function(root) String.IsNullOrWhiteSpace(root.UnexpandedPath))
        End Sub
    End Module
End Namespace
