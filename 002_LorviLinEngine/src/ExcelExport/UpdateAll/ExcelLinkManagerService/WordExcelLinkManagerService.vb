' Word variant of the link manager service: it reports the feature as unavailable.
Namespace ExcelExport.UpdateAll.ExcelLinkManagerService
Public Class WordExcelLinkManagerService
    Implements IExcelLinkManagerService
    Public Function IsSupported() As Boolean Implements IExcelLinkManagerService.IsSupported
        Return False
    End Function

    ''' <summary>
    ''' Always throws NotSupportedException, so callers must check IsSupported first.
    ''' </summary>
    Public Sub OpenExcelLinkManager() Implements IExcelLinkManagerService.OpenExcelLinkManager
        Throw New NotSupportedException("Excel link manager is not supported in Word")
    End Sub
End Class
End Namespace
