Imports System.Collections.Concurrent
Imports LorviLin.Common.Enums

Namespace LibraryV2.LibraryRoots.Accessibility
    ''' <summary>
    ''' What the user can do with a library root, from the three checks each kind of root makes.
    ''' The answer is kept per root path until InvalidateCache, since the checks reach the network.
    ''' </summary>
    Public MustInherit Class LibraryAccessibility
        Implements ILibraryAccessibility

        Private Shared ReadOnly Cache As New ConcurrentDictionary(Of String, AccessibilityType)

        Protected ReadOnly Property LibraryRoot As ILibraryRoot

        Protected Sub New(libraryRoot As ILibraryRoot)
            Me.LibraryRoot = libraryRoot
        End Sub

        Public Shared Sub InvalidateCache()
            Cache.Clear()
        End Sub

        Public MustOverride Function LibraryExists() As Boolean Implements ILibraryAccessibility.LibraryExists
        Public MustOverride Function LibraryIsAccessible() As Boolean Implements ILibraryAccessibility.LibraryIsAccessible
        Public MustOverride Function LibraryIsReadOnly() As Boolean Implements ILibraryAccessibility.LibraryIsReadOnly

        ''' <summary>
        ''' A library the user may write to is administered by the user (publishing, renaming,
        ''' deleting); a read-only one is only viewed.
        ''' </summary>
        Public ReadOnly Property UserIsAdmin As Boolean Implements ILibraryAccessibility.UserIsAdmin
            Get
                Return GetAccessibility() = AccessibilityType.AccessibleForAdmin
            End Get
        End Property

        Public Function GetAccessibility() As AccessibilityType Implements ILibraryAccessibility.GetAccessibility
            Return Cache.GetOrAdd(LibraryRoot.Path.PathAsString, Function(path) ComputeAccessibility())
        End Function

        Public Function ShouldBeInTree() As Boolean Implements ILibraryAccessibility.ShouldBeInTree
            Dim accessibility = GetAccessibility()
            Return accessibility = AccessibilityType.AccessibleForAdmin OrElse accessibility = AccessibilityType.Accessible
        End Function

        Private Function ComputeAccessibility() As AccessibilityType
            If Not LibraryExists() Then Return AccessibilityType.NotExists
            If Not LibraryIsAccessible() Then Return AccessibilityType.NoAccess
            Return If(LibraryIsReadOnly(), AccessibilityType.Accessible, AccessibilityType.AccessibleForAdmin)
        End Function
    End Class
End Namespace
