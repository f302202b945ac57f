' Runs a refresh sequence through one Execute call.
Namespace PowerPoint.TOCV3.Refresh
Public Interface IRefreshSequence
    Sub Execute()
End Interface
End Namespace
