' Describes how a variable is computed: LogicType is read as an enum name string.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
<Serializable>
<JsonObject(ItemRequired:=Required.Always)>
<SerializedIn("Configuration", Method.Download, "wizardConfiguration.json")>
Public Class VariableComputationDTO
    <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
    Public Property LogicType As VariableComputationTypes
    ''' <summary>
    ''' Each dictionary is one row of column name to value, with "*" as a wildcard and a "Result"
    ''' column.
    ''' </summary>
    Public Property Parameters As List(Of Dictionary(Of String, String))
End Class
End Namespace
