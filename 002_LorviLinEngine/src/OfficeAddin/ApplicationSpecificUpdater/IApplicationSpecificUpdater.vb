' A single application-specific update step to execute.
Option Strict On
Option Explicit On

Namespace OfficeAddin.ApplicationSpecificUpdater
    Public Interface IApplicationSpecificUpdater
        Sub Execute()
    End Interface
End Namespace
