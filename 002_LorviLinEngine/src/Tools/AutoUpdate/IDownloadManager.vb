' Manages update download jobs: start one for an update into a local folder, process the current
' jobs, ask whether any remain, or try to cancel with a reason.
Namespace Tools.AutoUpdate
Public Interface IDownloadManager
    Sub ProcessCurrentJobs()
    Sub CreateAndStartDownloadJob(update As IUpdate, localFolder As IO.DirectoryInfo)
    Sub TryCancel(reason As String)
    Function AnyRemainingJobs() As Boolean
End Interface
End Namespace
