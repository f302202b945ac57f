Namespace OfficeAddin.ApplicationSpecificUpdater
''' <summary>
''' Used in application that do not require specific update process
''' </summary>
Public Class NothingSpecificToUpdate
    Implements IApplicationSpecificUpdater

    ''' <inheritdoc/>
    Public Sub Execute() Implements IApplicationSpecificUpdater.Execute
        ' Nothing to do as expected
    End Sub
End Class
End Namespace
