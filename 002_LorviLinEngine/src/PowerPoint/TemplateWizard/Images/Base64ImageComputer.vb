' Decodes the configured member's base64 value and writes the bytes to a local temporary file,
' returning the helper's string result as the computed field.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.Images
    Public Class Base64ImageComputer
        Inherits FromSingleFieldComputerBase

        Public Sub New(parameters As Dictionary(Of String, String))
            MyBase.New(parameters)
        End Sub

        Public Overrides Function ComputeFieldAsync(values As ItemMembersValueByName) As Task(Of String)
            Dim fieldValue = GetFieldValue(values)
            If fieldValue Is Nothing Then Return Task.FromResult(fieldValue)

            ' Invalid base64 makes FromBase64String throw here, and the exception reaches the
            ' caller directly rather than as a faulted task.
            Dim bytes = Convert.FromBase64String(fieldValue)
            Return Task.FromResult(Common.Network.DownloadHelper.WriteBytesToLocalTemporaryFile(bytes))
        End Function
    End Class
End Namespace
