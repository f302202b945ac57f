' Gathers the user information that is sent with update and license requests.
Namespace Tools.AutoUpdate.WebUpdate
Public Interface IUserInfoFinder
    Function GetUserInfo() As UserInfo
End Interface
End Namespace
