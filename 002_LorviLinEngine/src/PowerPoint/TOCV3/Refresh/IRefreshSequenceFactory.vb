' Builds an IRefreshSequence from an IOperationContext; showWaitWindow defaults to False.
Namespace PowerPoint.TOCV3.Refresh
Public Interface IRefreshSequenceFactory
    Function CreateSequence(context As IOperationContext, Optional showWaitWindow As Boolean = False) As IRefreshSequence
End Interface
End Namespace
