' Imports the visual that a tag describes, given a window handle, and offers InvalidateReport for
' a report id.
Imports LorviLin.Engine.PowerBiV2.Model.Tag

Namespace PowerBiV2.Service.Interface
    Public Interface IImportService
        Function ImportVisualAsync(params As PowerBiTag, wpfWindow As IntPtr) As Task
        Sub InvalidateReport(reportId As String)
    End Interface
End Namespace
