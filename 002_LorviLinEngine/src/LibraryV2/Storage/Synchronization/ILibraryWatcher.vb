' A watcher bound to one library root, started and stopped explicitly.
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.Storage.Synchronization

    Friend Interface ILibraryWatcher
        ReadOnly Property LibraryRoot As ILibraryRoot
        Sub StartWatcher()
        Sub StopWatcher()
    End Interface

End Namespace
