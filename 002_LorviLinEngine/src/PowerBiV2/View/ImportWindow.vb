Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language.UiMessages
Imports LorviLin.Engine.JstoV2.Handlers.Interface
Imports LorviLin.Engine.JstoV2.Helpers
Imports LorviLin.Engine.JstoV2.Model
Imports LorviLin.Engine.JstoV2.Wpf
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports TokenRequestParams = LorviLin.Engine.PowerBi.Model.TokenRequestParams

Namespace PowerBiV2.View
    ''' <summary>
    ''' The import window: the page lists the user's reports, and a visual or page the user picks is
    ''' captured and inserted into the document. Closing only hides it.
    ''' </summary>
    Public Class ImportWindow
        Inherits EdgeWindow

        Private ReadOnly _importService As IImportService
        Private ReadOnly _tokenService As ITokenService
        Private ReadOnly _userEventService As IUserEventService

        Public Sub New(importService As IImportService, tokenService As ITokenService, userEventService As IUserEventService, urlService As IUrlService, resourceProvider As IResourceProvider)
            MyBase.New(New EdgeViewModel(PowerBiLinkMessages.ImportWindowTitle), urlService.ImportPage, resourceProvider)
            _importService = importService
            _tokenService = tokenService
            _userEventService = userEventService
            ' A sign-in made in the update pane signs the import page in as well.
            AddHandler _userEventService.Authenticated, AddressOf NotifyAuthentication
        End Sub

        Private Sub NotifyAuthentication()
            ExecuteJavaScript("window.dispatchEvent(new CustomEvent('@auth/POWERBI_LOGIN'))")
        End Sub

        ''' <summary>
        ''' Shows the page at path, such as "/#/import/{workspace}/reports/{report}/page/{page}".
        ''' </summary>
        Public Sub GoToPath(path As String)
            ExecuteJavaScript($"window.location.href ='{path}'")
        End Sub

        <ActionHandler("@import/IMPORT_VISUAL")>
        Public Function ImportVisual(tag As PowerBiTag) As Task
            Return _importService.ImportVisualAsync(tag, Me.GetWindowHandle())
        End Function

        <ActionHandler("@import/NOTIFY_REPORT_CHANGE")>
        Public Sub NotifyReportChange(reportId As String)
            _importService.InvalidateReport(reportId)
        End Sub

        <ActionHandler("@auth/GET_TOKEN")>
        Public Function GetToken(request As TokenRequestParams) As Task(Of String)
            Return _tokenService.GetTokenAsync(request, Me.GetWindowHandle())
        End Function

        <ActionHandler("@auth/DISCONNECT")>
        Public Function Disconnect() As Task
            Return _tokenService.HandleDisconnect()
        End Function

        <ActionHandler("@auth/GET_USER_DESCRIPTION")>
        Public Function GetUserDescription() As Task(Of Object)
            Return _tokenService.GetUserDescription()
        End Function

        <ActionHandler("@update/OPEN_LINK")>
        Public Sub OpenLink(link As String)
            PowerBiLinks.OpenInBrowser(link)
        End Sub
    End Class
End Namespace
