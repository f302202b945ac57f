' Outcomes of opening a source file, numbered explicitly from 1 to 10, so no member is 0.
Namespace ImportExcel
Public Enum OpenSourceFileResult

    Success = 1
    AlreadyOpened = 2
    Failed = 3
    AnotherSourceOpened = 4
    PwdProtected = 5
    SourceNeverSaved = 6
    SameNameAlreadyOpened = 7
    FileDoesntExist = 8

    OpenActionForwardedToIManage = 9
    CancelledByUser = 10

End Enum
End Namespace
