' Handles authentication-related JavaScript actions through static async methods: each one awaits
' AuthenticationTokenService, then resolves or rejects the same action. Errors are caught and
' become rejections instead of being propagated, so callers can start these tasks without awaiting
' them.
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.ErrorHandling
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Jsto
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Engine.PowerBi.Service

Namespace PowerBi.Controller
Public Class TokenController

    Public Shared Async Function HandleTokenRequest(action As JavaScriptAction) As Task
        Try
            Dim options As TokenRequestParams = action.DecodePayload(Of TokenRequestParams)()

            Dim token As String = Await AuthenticationTokenService.GetPowerBiTokenAsync(options.Scopes, options.Options)

            ' A null token without an exception is still reported to the page as a failure.
            If token Is Nothing Then
                action.Reject(New Exception("Unable to retrieve a valid Power BI token"))
            Else
                action.Resolve(token)
            End If
        Catch ex As AuthenticationException
            action.Reject(ex, ex.ErrorCode)
        Catch ex As Exception
            action.Reject(ex)
        End Try
    End Function


    Public Shared Async Function HandleDisconnect(action As JavaScriptAction) As Task
        Try
            Await AuthenticationTokenService.Disconnect()
            ' Runs only after Disconnect succeeds; if Disconnect throws, the report URL state is
            ' kept.
            ReportUrlService.Reset()
            action.Resolve(Nothing)
        Catch ex As Exception
            ' Only the message is kept, so the page sees a plain Exception without the original
            ' type.
            action.Reject(New Exception(ex.Message))
        End Try
    End Function


    Public Shared Async Function GetUserDescription(action As JavaScriptAction) As Task
        Try
            Dim desc As UserDescription = Await AuthenticationTokenService.GetUserDescription()
            action.Resolve(desc)
        Catch ex As Exception
            action.Reject(New Exception(ex.Message))
        End Try
    End Function
End Class
End Namespace
