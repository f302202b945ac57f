Imports Newtonsoft.Json

Namespace Config.UpdateSystem
    ''' <summary>
    ''' Writes SharePointCustomizationInformation to the JSON of the file's field and reads it back.
    ''' </summary>
    Public NotInheritable Class SharePointCustomizationInformationSerializer
        Private Sub New()
        End Sub

        Public Shared Function Serialize(information As SharePointCustomizationInformation) As String
            Return JsonConvert.SerializeObject(information)
        End Function

        ''' <summary>Throws a JsonException when the text is not such JSON.</summary>
        Public Shared Function Deserialize(json As String) As SharePointCustomizationInformation
            Dim information = JsonConvert.DeserializeObject(Of SharePointCustomizationInformation)(json)
            If information Is Nothing Then Throw New JsonSerializationException("Empty customization information")
            Return information
        End Function
    End Class
End Namespace
