' Update outcome: Ok is 0, followed by six other results.
Namespace ImportExcel
Public Enum UpdateResult
    Ok
    UnsupportedStoryType
    NoSource
    DateConflict
    MultipleSourcesConflict
    AuthorLockingInWord
    SingleSourceUnavailable
End Enum
End Namespace
