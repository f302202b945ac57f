' Five activation failure reasons, declared Friend so only this assembly sees them.
Namespace Activation
    Friend Enum ActivationErrorTypes
        CoworkerIsEmpty
        CoworkerNotFound
        NoAccount
        NoAdmin
        NoMailSent
    End Enum

End Namespace
