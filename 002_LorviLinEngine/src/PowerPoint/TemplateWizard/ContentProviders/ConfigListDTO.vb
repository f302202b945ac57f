' Describes one configured list read from JSON: an Id and its items. Because ItemRequired is
' Always, JSON missing either property fails to deserialize.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.ContentProviders
<Serializable>
<JsonObject(ItemRequired:=Required.Always)>
<SerializedIn("Configuration", Method.Configuration, "wizardConfiguration.json")>
Public Class ConfigListDTO

    Public Property Id As String

    Public Property Items As List(Of WizardListItemDTO)

End Class
End Namespace
