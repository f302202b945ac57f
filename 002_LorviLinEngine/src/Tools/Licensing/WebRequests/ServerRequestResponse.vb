' Carries a request's success flag and, on failure, the raw response body.
Namespace Tools.Licensing.WebRequests
    Friend Structure ServerRequestResponse
        Public Property IsSuccess As Boolean
        Public Property ResponseContent As String
    End Structure
End Namespace
