' Supplies the current UserInfo, which the requester encrypts into the request URI.
Namespace Tools.AutoUpdate.WebUpdate

    Public Class UserInfoFinder
        Implements IUserInfoFinder

        Public Function GetUserInfo() As UserInfo Implements IUserInfoFinder.GetUserInfo
            Return UserInfo.GetCurrentInstance()
        End Function
    End Class
End Namespace
