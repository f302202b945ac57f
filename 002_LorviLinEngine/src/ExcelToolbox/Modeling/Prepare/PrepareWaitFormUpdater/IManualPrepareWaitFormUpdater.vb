' Declares a Friend-scoped wait form updater that can be marked as failed.
Namespace ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
Friend Interface IManualPrepareWaitFormUpdater

    Sub Fail()

End Interface
End Namespace
