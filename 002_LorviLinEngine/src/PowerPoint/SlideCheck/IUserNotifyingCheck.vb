' Runs a check and notifies the user in one call that returns no value.
Namespace PowerPoint.SlideCheck
Public Interface IUserNotifyingCheck
    Sub CheckAndNotifyUser()
End Interface
End Namespace
