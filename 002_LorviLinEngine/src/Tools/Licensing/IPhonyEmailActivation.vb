' Tells whether activation with a phony email is enabled and tries to get that activation email.
Namespace Tools.Licensing
Public Interface IPhonyEmailActivation
    Function IsEnabled() As Boolean
    Function TryGetActivationEmail() As String
End Interface
End Namespace
