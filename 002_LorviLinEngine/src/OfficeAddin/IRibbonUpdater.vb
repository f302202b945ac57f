' Tries to update ribbon enabling, with a flag that forces disable.
Namespace OfficeAddin
    Public Interface IRibbonUpdater

        Sub TryUpdateEnabling(forceDisable As Boolean)

    End Interface
End Namespace
