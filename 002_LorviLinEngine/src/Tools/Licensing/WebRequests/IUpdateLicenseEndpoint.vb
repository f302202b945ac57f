' Sends a license update request for the user and returns the result as a task.
Namespace Tools.Licensing.WebRequests
Public Interface IUpdateLicenseEndpoint
    Function CreateRequestAndGetResponseAsync(userInfo As UserInfo) As Threading.Tasks.Task(Of LicensingRequestResult)
End Interface
End Namespace
