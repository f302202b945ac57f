Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.Apis
    ''' <summary>
    ''' A parameter sent to a web service method: its name there, and the wizard field whose value
    ''' it carries. A list parameter carries the field's several values (a multiple selection).
    ''' </summary>
    <Serializable>
    <SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
    Public Class ApiParameterDTO
        Public Property Name As String
        Public Property InputId As String
        Public Property IsList As Boolean
    End Class
End Namespace
