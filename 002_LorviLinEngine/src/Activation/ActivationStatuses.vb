' Three public activation states, numbered 0 to 2 by declaration order.
Namespace Activation
    Public Enum ActivationStatuses
        EnterYourEmail
        EnterYourEmailFail
        EnterCoworkerEmail
    End Enum

End Namespace
