' Lists customization packages by posting the current user's info as JSON to the cloud read-list
' endpoint and turning each returned JSON object into a cloud package that carries its own SAS
' URI. The repository given at construction is used only when the cloud returns no packages, so a
' non-empty cloud result always wins.
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Interfaces
Imports LorviLin.Engine.Tools

Namespace Config.UpdateSystem.Controllers.LorviLinCloud

    Public Class LorviLinCloudCustomizationRepository
        Implements ICustomizationRepository

        Private ReadOnly _fallbackRepository As ICustomizationRepository

        Sub New(fallbackRepository As ICustomizationRepository)
            _fallbackRepository = fallbackRepository
        End Sub

        <Serializable, SerializedIn("Exchanges with LorviLin endopoints", Method.None, "")>
        Public Class CloudCustomizationAdditionalDataDto

            Public SasUri As String

        End Class

        Public Async Function ListCustomizationsAsync() As Task(Of List(Of CustomizationPackage)) Implements ICustomizationRepository.ListCustomizationsAsync

            'If result is empty, fall back to tenant included customizations
            Dim customizationsFromCloud As List(Of CustomizationPackage)

            Dim webRequest As New HttpClientWrapper()
            Dim response = Await webRequest.DoPostRequestAsync(EndPoints.CustomizationCloudReadListEndpoint(), "application/json", JsonConvert.SerializeObject(UserInfo.GetCurrentInstance()))
            ' A non-success status throws here, so HTTP errors reach the caller and never the
            ' fallback.
            response.EnsureSuccessStatusCode()
            Dim content = Await response.Content.ReadAsStringAsync()

            Dim customizations As JObject() = JsonConvert.DeserializeObject(Of JObject())(content)

            ' Each JSON object is read twice, once as the customization and once through the DTO
            ' to pick out SasUri, and the packages are cast to the base type.
            customizationsFromCloud = customizations.Select(Function(c) New CloudCustomizationPackage(c.ToObject(Of Customization), c.ToObject(Of CloudCustomizationAdditionalDataDto).SasUri)).Cast(Of CustomizationPackage)().ToList()


            If customizationsFromCloud.Any() Then
                Return customizationsFromCloud
            End If

            Return Await _fallbackRepository.ListCustomizationsAsync()

        End Function

    End Class

End Namespace
