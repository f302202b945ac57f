' Update status values that start at 1, so Ok is 1, AutoUpdateDisabled is 2, and 0 is not a
' member.
Namespace Tools.AutoUpdate.WebUpdate
Public Enum ChromiumUpdateStatus
    Ok = 1
    AutoUpdateDisabled
End Enum
End Namespace
