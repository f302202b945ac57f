' Plain data holder for a visual's descriptive details: title, report, workspace, page, visual
' name, timestamp, updater, and untyped filters and data points.
Namespace PowerBi.Model

    Public Class VisualMetadata

        Public Property Title As String
        Public Property ReportName As String
        Public Property WorkspaceName As String
        Public Property PageDisplayName As String
        Public Property Timestamp As Double
        Public Property Updater As String

        Public Property VisualName As String

        Public Property Filters As Object
        Public Property DataPoints As Object

    End Class

End Namespace
