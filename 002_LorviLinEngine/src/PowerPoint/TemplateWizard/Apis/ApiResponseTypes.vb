' Lists API response kinds and is marked Serializable; SingleValue is 0 and ItemsList is 1.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.Apis
<Serializable>
<SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
Public Enum ApiResponseTypes
    SingleValue
    ItemsList
End Enum
End Namespace
