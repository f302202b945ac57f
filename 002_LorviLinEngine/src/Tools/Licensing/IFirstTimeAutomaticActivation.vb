' Decides whether first-time automatic activation should run and, during it, updates the mail
' address held in the user info.
Namespace Tools.Licensing
Public Interface IFirstTimeAutomaticActivation
    Function ShouldRunFirstTimeAutomaticActivation() As Boolean
    Sub UpdateMailUsingAdIfFirstTimeActivation(userInfo As UserInfo)
End Interface
End Namespace
