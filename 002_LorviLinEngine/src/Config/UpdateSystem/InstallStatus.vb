' Install outcomes; Success is 0, and each other value names why installation stopped.
Namespace Config.UpdateSystem
    Public Enum InstallStatus
        Success
        LockedFile
        CopyFailed
        CloseOfficeApps
        UserCanceled
    End Enum
End Namespace
