Imports LorviLin.Common.Network.WebRequest

Namespace PowerPoint.TemplateWizard.Apis.Methods
    ''' <summary>
    ''' A method answering one value, or a list of items (read through OData when the service has an
    ''' OData root).
    ''' </summary>
    Public NotInheritable Class ApiMethodFactory
        Private Sub New()
        End Sub

        Public Shared Function Create(apiDto As ApiDTO, methodDto As ApiMethodDTO, url As String, interceptors As IEnumerable(Of IHttpInterceptor)) As IApiMethod
            If methodDto.ResponseType = ApiResponseTypes.SingleValue Then
                Return New ApiMethodSingleValue(apiDto, methodDto, url, interceptors)
            End If
            If String.IsNullOrEmpty(apiDto.ODataRoot) Then
                Return New ApiMethodItemsList(apiDto, methodDto, url, interceptors)
            End If
            Return New ODataApiMethodItemsList(apiDto, methodDto, url, interceptors)
        End Function
    End Class
End Namespace
