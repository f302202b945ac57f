' Acquires access tokens either from request parameters or from scopes and options, each with an
' overload that also takes a window handle. The service offers HandleDisconnect alongside a
' Disconnected event, and GetUserDescription returns the user description as an untyped object.
Imports TokenRequestParams = LorviLin.Engine.PowerBi.Model.TokenRequestParams
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Common.Enums

Namespace PowerBiV2.Service.Interface
    Public Interface ITokenService
        Event Disconnected()

        Function GetTokenAsync(tokenRequest As TokenRequestParams) As Task(Of String)
        Function GetTokenAsync(tokenRequest As TokenRequestParams, wpfWindow As IntPtr) As Task(Of String)
        Function GetTokenAsync(scopes As String(), options As TokenOptions) As Task(Of String)
        Function GetTokenAsync(scopes As String(), options As TokenOptions, wpfWindow As IntPtr) As Task(Of String)

        Function HandleDisconnect() As Task
        Function GetUserDescription() As Task(Of Object)
    End Interface
End Namespace
