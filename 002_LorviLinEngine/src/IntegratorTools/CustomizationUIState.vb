' Customization UI states numbered from 1, so an unset zero value names none.
Namespace IntegratorTools
    Public Enum CustomizationUIState
        BlockingError = 1
        NonBlockingError
        CanInteract
        WaitingForGitResult
        Initialization
    End Enum
End Namespace
