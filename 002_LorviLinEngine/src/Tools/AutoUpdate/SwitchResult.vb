' Outcome of switching binaries: no update to apply, success or failure.
Namespace Tools.AutoUpdate
Public Enum SwitchResult
    DoNotUpdate
    Success
    Failure
End Enum
End Namespace
