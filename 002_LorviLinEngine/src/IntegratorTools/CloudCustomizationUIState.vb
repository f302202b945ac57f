' UI states for cloud customization, numbered from 1, so a default zero value names no state.
Namespace IntegratorTools
    Public Enum CloudCustomizationUIState
        Idle = 1
        CheckingAvailability
        Exists
        DoesNotExist
        HasError
        BlockingError
        PerformingSwitch
        UpdateAccountAddInAvailable
    End Enum
End Namespace
