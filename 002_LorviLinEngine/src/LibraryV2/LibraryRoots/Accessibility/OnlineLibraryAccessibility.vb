' Answers the same accessibility questions for a library kept in online file storage. It delegates
' to a storage wrapper that is created lazily on first use. A wrapper that resolves to Nothing is
' treated as not existing, not read-only and not accessible.
Imports LorviLin.Common.OnlineFileStorage

Namespace LibraryV2.LibraryRoots.Accessibility
Friend Class OnlineLibraryAccessibility
    Inherits LibraryAccessibility

    Private ReadOnly _onlineFileStorageWrapper As Lazy(Of IOnlineFileStorageWrapper)
    Private ReadOnly Property OnlineFileStorageWrapper As IOnlineFileStorageWrapper
        Get
            Return _onlineFileStorageWrapper.Value
        End Get
    End Property

    Sub New(libraryRoot As ILibraryRoot, onlineFileStorageWrapper As Lazy(Of IOnlineFileStorageWrapper))
        MyBase.New(libraryRoot)
        _onlineFileStorageWrapper = onlineFileStorageWrapper
    End Sub

    Public Overrides Function LibraryExists() As Boolean
        ' The null-conditional call yields a nullable Boolean, so If falls back to False when the
        ' wrapper is Nothing.
        Return If(OnlineFileStorageWrapper?.Exists(), False)
    End Function

    Public Overrides Function LibraryIsReadOnly() As Boolean
        Return If(OnlineFileStorageWrapper?.IsReadOnly(), False)
    End Function

    Public Overrides Function LibraryIsAccessible() As Boolean
        If OnlineFileStorageWrapper Is Nothing Then Return False
        Return OnlineFileStorageWrapper.AreFilesAccessible()
    End Function

End Class
End Namespace
