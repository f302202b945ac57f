' Wraps one configured API: it resolves a single authenticator from the DTO, then turns each
' method DTO into an IApiMethod keyed by its route name. Every method gets an interceptor sequence
' that is either the authenticator alone or the authenticator followed by a request interceptor
' that copies the DTO's fixed headers onto each outgoing request.
Imports System.Net.Http
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.Methods
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Authentication

Namespace PowerPoint.TemplateWizard.Apis
    Public Class Api
        Implements IApi

        Private ReadOnly _dto As ApiDTO
        Private ReadOnly _url As String
        Private ReadOnly _authenticator As IAuthenticator
        Friend ReadOnly Property ApiMethodsPerRoute As Dictionary(Of String, IApiMethod) Implements IApi.ApiMethodsPerRoute

        Public Sub New(dto As ApiDTO, authenticators As Dictionary(Of String, IAuthenticator))
            _dto = dto
            _url = dto.Url
            ' This must run before the dictionary is built, because CreateApiMethod reads
            ' _authenticator through GetInterceptors.
            _authenticator = AuthenticatorFactory.GetAuthenticator(authenticators, dto.Authentication, dto.AuthenticatorId)
            ' ToDictionary throws if two method DTOs share the same route name.
            ApiMethodsPerRoute = _
                dto.ApiMethods.Select(AddressOf CreateApiMethod).ToDictionary(Function(method) method.RouteName)
        End Sub

        Private Function CreateApiMethod(methodDto As ApiMethodDTO) As IApiMethod
            ' This is called once per method, so each method receives its own interceptor array
            ' and its own header interceptor.
            Dim interceptors = GetInterceptors()
            Return ApiMethodFactory.Create(_dto, methodDto, _url, interceptors)
        End Function

        Private Function GetInterceptors() As IEnumerable(Of IHttpInterceptor)
            If _dto.Headers Is Nothing OrElse Not _dto.Headers.Any Then
                Return _authenticator.Yield().Cast(Of IHttpInterceptor)
            End If
            Return New IHttpInterceptor() {
                _authenticator,
                New RequestInterceptor(
                    Sub(message As HttpRequestMessage)
                        ' Headers are added on every request, so a header key that is already
                        ' present on the message is added again rather than replaced.
                        _dto.Headers.ForEach(Sub(kvp) message.Headers.Add(kvp.Key, kvp.Value))
                    End Sub)}
        End Function
    End Class
End Namespace
