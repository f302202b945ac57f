' An updater that can also run the whole auto-update as an asynchronous task.
Namespace Tools.AutoUpdate
Public Interface IAutoUpdater
    Inherits IUpdater

    Function AutoUpdateAsync() As Threading.Tasks.Task
End Interface
End Namespace
