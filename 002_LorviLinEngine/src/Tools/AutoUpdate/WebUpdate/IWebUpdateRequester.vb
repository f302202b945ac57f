' Sends the update GET request for a channel, with user info, a certificate string and whether the
' update service is installed, and returns the response as text.
Namespace Tools.AutoUpdate.WebUpdate
Public Interface IWebUpdateRequester
    Function DoGetRequestAndReadResponse(updateChannel As UpdateChannel, getCurrentInstance As UserInfo, tryGetCertificate As String, updateServiceInstalled As Boolean) As String
End Interface
End Namespace
