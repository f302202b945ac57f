''' <summary>
''' Lists four integer-backed choices, valued 0 through 3, for handling stored application status.
''' </summary>
Friend Enum AppStatusStorageMode As Integer
    Keep = 0
    ResetAtEnd = 1
    DisableAtStart = 2
    None = 3
End Enum
