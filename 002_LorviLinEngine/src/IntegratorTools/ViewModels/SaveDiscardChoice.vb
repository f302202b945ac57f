' Save or discard answer, where zero, the default value, is NoChoice.
Namespace IntegratorTools.ViewModels
    Public Enum SaveDiscardChoice
        NoChoice = 0
        Save
        Discard
    End Enum
End Namespace
