' Holds the library roots: saves them, lists all, accessible or writeable ones or the one for a
' storage unit path, checks for a default, connects to SharePoint for a reason, and raises
' LibraryRootsChanged on demand.
Imports LorviLin.Common.SharePoint.Authentication
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Common.Helpers

Namespace LibraryV2.Settings
    Public Interface ILibraryRootsController
        Event LibraryRootsChanged()

        Sub SaveLibraryRoots(libraryRoots As IList(Of ILibraryRoot))
        Function GetLibraryRoots() As IEnumerable(Of ILibraryRoot)
        Function GetAccessibleLibraryRoots() As IEnumerable(Of ILibraryRoot)
        Function GetWriteableLibraryRoots() As IEnumerable(Of ILibraryRoot)
        Function HasDefaultLibraryRoot() As Boolean
        Function GetLibraryRoot(storageUnitPath As StructuredPath) As ILibraryRoot
        Sub RaiseLibraryRootsChanged()
        Sub ConnectToSharePoint(reason As ReasonType)
    End Interface
End Namespace
