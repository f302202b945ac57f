' Supplies the addresses of the embedding web page on a fixed host. The import and update pages
' are built once, as absolute fragment URIs, in the constructor. Report page addresses are
' returned on request as relative fragment paths under the import route.
Imports LorviLin.Engine.PowerBiV2.Service.Interface

Namespace PowerBiV2.Service
    ''' <summary>
    ''' Service that handles the route to the Power BI embedding page
    ''' </summary>
    Public Class UrlService
        Implements IUrlService

        Private Const IMPORT_ROUTE As String = "import"
        Private Const UPDATE_ROUTE As String = "update"

        Public ReadOnly Property ImportPage As Uri Implements IUrlService.ImportPage
        Public ReadOnly Property UpdatePage As Uri Implements IUrlService.UpdatePage

        Public Sub New()
            ImportPage = BuildUri(IMPORT_ROUTE)
            UpdatePage = BuildUri(UPDATE_ROUTE)
        End Sub

        Public Function GetPathToReportPage(workspaceId As String, reportId As String, pageName As String) As String Implements IUrlService.GetPathToReportPage
            ' Workspace w1, report r1 and page p1 give /#/import/w1/reports/r1/page/p1. The values
            ' are inserted without escaping.
            Return $"/#/{IMPORT_ROUTE}/{workspaceId}/reports/{reportId}/page/{pageName}"
        End Function

        Private Shared Function BuildUri(component As String) As Uri
            ' The route is placed after "#/", so it lands in the URI fragment rather than the
            ' server path.
            Return New Uri($"https://lorvilin-jsto/#/{component}")
        End Function

        Public Shared Function GetRootUri() As Uri
            Return New Uri("https://lorvilin-jsto")
        End Function

    End Class
End Namespace
