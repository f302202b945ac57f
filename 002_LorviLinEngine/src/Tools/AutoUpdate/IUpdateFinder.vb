' Returns the update to download, or Nothing when there is none.
Namespace Tools.AutoUpdate
Public Interface IUpdateFinder
    Function GetUpdateToDownloadOrNothing() As IUpdate
End Interface
End Namespace
