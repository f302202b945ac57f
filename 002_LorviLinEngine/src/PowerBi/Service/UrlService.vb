' Holds the route name constants for import and update.
Namespace PowerBi.Service
    Public Class UrlService
        Public Const IMPORT_ROUTE As String = "import"
        Public Const UPDATE_ROUTE As String = "update"
    End Class
End Namespace
