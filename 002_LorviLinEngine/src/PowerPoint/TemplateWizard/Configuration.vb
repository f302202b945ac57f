Imports System.IO
Imports Newtonsoft.Json

Namespace PowerPoint.TemplateWizard
    ''' <summary>
    ''' A dynamic template's wizard configuration, read from its wizardConfiguration.json.
    ''' </summary>
    Public Class Configuration
        Public ReadOnly Property Dto As ConfigurationDTO

        Public Sub New(dto As ConfigurationDTO)
            Me.Dto = dto
        End Sub

        Public Shared Function FromFileName(fileName As String) As Configuration
            If Not File.Exists(fileName) Then
                Throw New TemplateWizardException($"Template Wizard Configuration: file {fileName} not found")
            End If
            Try
                Return New Configuration(JsonConvert.DeserializeObject(Of ConfigurationDTO)(File.ReadAllText(fileName)))
            Catch ex As JsonException
                Throw New TemplateWizardException($"Template Wizard Configuration: {fileName} could not be read", ex)
            End Try
        End Function
    End Class
End Namespace
