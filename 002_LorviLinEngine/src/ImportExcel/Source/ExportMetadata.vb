' Records the export options as two stats-tracking strings, one for hidden-cell preservation and
' one for width preservation, fixed when the object is constructed.
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.Source
    Public Class ExportMetadata : Implements IMetadata
        Public Sub New(exportOptions As ExportOptions)
            _Metadata = {
                $"preserveVisibility: {exportOptions.PreserveHiddenCells}",
                $"preserveWidth: {exportOptions.PreserveWidth}"
            }
        End Sub

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
    End Class
End Namespace
