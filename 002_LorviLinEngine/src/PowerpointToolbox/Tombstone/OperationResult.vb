' Outcome of a tombstone operation: canceled, succeeded or failed.
Namespace PowerpointToolbox.Tombstone
Public Enum OperationResult
    Canceled
    Success
    Failure
End Enum
End Namespace
