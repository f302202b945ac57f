Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Language.UiMessages
Imports LorviLin.Engine.JstoV2
Imports LorviLin.Engine.JstoV2.Handlers.Interface
Imports LorviLin.Engine.JstoV2.Helpers
Imports LorviLin.Engine.JstoV2.WinForm
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Module
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports GoToSourcePayload = LorviLin.Engine.PowerBi.Model.GoToSourcePayload
Imports TokenRequestParams = LorviLin.Engine.PowerBi.Model.TokenRequestParams

Namespace PowerBiV2.View
    ''' <summary>
    ''' The update pane of one document window: the page lists the document's Power BI visuals, goes
    ''' to one, updates the chosen ones and polls their results one by one.
    ''' </summary>
    Public Class UpdatePane
        Implements IUpdatePane

        ''' <summary>
        ''' 25 for the pane's ornament and 350 for its content.
        ''' </summary>
        Private Const PaneWidth As Integer = 375

        Private ReadOnly _visualService As IVisualService
        Private ReadOnly _updateService As IUpdateService
        Private ReadOnly _userEventService As IUserEventService
        Private ReadOnly _tokenService As ITokenService
        Private ReadOnly _results As New LongPollingQueue(Of VisualUpdateResult)()
        Private ReadOnly _control As WebControl
        Private ReadOnly _pane As CustomTaskPane

        Public Sub New(taskPanes As CustomTaskPaneCollection, resourceProvider As IResourceProvider, urlService As IUrlService, visualService As IVisualService, updateService As IUpdateService, userEventService As IUserEventService, tokenService As ITokenService)
            _visualService = visualService
            _updateService = updateService
            _userEventService = userEventService
            _tokenService = tokenService
            AddHandler _updateService.VisualUpdate, AddressOf _results.SendPayload
            _control = New WebControl(resourceProvider)
            _control.Initialize(urlService.UpdatePage, ActionHandlerFactory.FromObject(Me))
            _pane = taskPanes.Add(_control, PowerBiLinkMessages.UpdatePaneTitle, ActiveWindowScope.ActiveDocumentWindow())
            TaskPaneSizeAndPositionSetter.SetDpiIndependentWidth(_pane, PaneWidth)
            _pane.DockPosition = MsoCTPDockPosition.msoCTPDockPositionRight
            _pane.DockPositionRestrict = MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNoChange
        End Sub

        ''' <summary>
        ''' Shows the pane and reloads its list, unless an update is running or the page is still
        ''' loading.
        ''' </summary>
        Public Sub ShowAndReload() Implements IUpdatePane.ShowAndReload
            _pane.Visible = True
            If _updateService.Updating OrElse _control.Navigating Then Return
            _control.WebView.Reload()
        End Sub

        <ActionHandler("@update/GET_VISUALS")>
        Public Function GetVisuals() As VisualExtractionResult
            Return _visualService.GetVisuals()
        End Function

        <ActionHandler("@update/GO_TO_VISUAL", False)>
        Public Sub GoToVisual(shapeInfo As String)
            _visualService.SelectVisual(shapeInfo)
        End Sub

        <ActionHandler("@update/UPDATE_VISUALS")>
        Public Function UpdateVisuals(payload As UpdateVisualsPayload) As Task
            Return _updateService.UpdateVisualsAsync(payload.Visuals, If(payload.EditSlicerStats, New Dictionary(Of SlicerType, Integer)))
        End Function

        ''' <summary>
        ''' Answered with the next result of the running update, the oldest first.
        ''' </summary>
        <ActionHandler("@update/AWAIT_UPDATE_RESULT")>
        Public Function AwaitUpdateResult() As Task(Of VisualUpdateResult)
            Return _results.WaitForPayloadAsync()
        End Function

        <ActionHandler("@update/CANCEL_UPDATE")>
        Public Sub CancelUpdate()
            _updateService.CancelUpdate()
        End Sub

        <ActionHandler("@import/OPEN_IMPORT_WINDOW")>
        Public Sub OpenImportWindow()
            _userEventService.OpenImportWindow()
        End Sub

        <ActionHandler("@update/GO_TO_SOURCE")>
        Public Function GoToSource(payload As GoToSourcePayload) As Task
            Return _userEventService.GoToSource(payload.ReportId, payload.PageName)
        End Function

        <ActionHandler("@update/AUTHENTICATED_FROM_UPDATE")>
        Public Sub AuthenticatedFromUpdate()
            _userEventService.RaiseAuthenticated()
        End Sub

        <ActionHandler("@auth/GET_TOKEN")>
        Public Function GetToken(request As TokenRequestParams) As Task(Of String)
            Return _tokenService.GetTokenAsync(request, _control.Handle)
        End Function

        <ActionHandler("@auth/GET_USER_DESCRIPTION")>
        Public Function GetUserDescription() As Task(Of Object)
            Return _tokenService.GetUserDescription()
        End Function

        <ActionHandler("@auth/DISCONNECT")>
        Public Function Disconnect() As Task
            Return _tokenService.HandleDisconnect()
        End Function

        <ActionHandler("@update/OPEN_LINK")>
        Public Sub OpenLink(link As String)
            PowerBiLinks.OpenInBrowser(link)
        End Sub
    End Class
End Namespace
