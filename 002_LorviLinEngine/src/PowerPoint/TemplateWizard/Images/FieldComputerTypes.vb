' Kinds of field computer a wizard configuration can name: a base64 image or a rename.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.Images
    <Serializable(), SerializedIn("Configuration", Method.Add, "wizardConfiguration.json")>
    Public Enum FieldComputerTypes
        ImageFromBase64
        Rename
    End Enum
End Namespace
