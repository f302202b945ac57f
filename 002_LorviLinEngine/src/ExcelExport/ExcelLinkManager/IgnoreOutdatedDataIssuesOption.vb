' Mutable holder for one Boolean flag, which is False until Value is set.
Namespace ExcelExport.ExcelLinkManager
    Public Class IgnoreOutdatedDataIssuesOption
        Public Value As Boolean
    End Class
End Namespace
