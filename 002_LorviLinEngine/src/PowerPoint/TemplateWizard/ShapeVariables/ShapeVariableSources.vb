' Where a shape variable's image comes from: the CV service, a file system path or a remote path.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.ShapeVariables
    <Serializable(), SerializedIn("Configuration", Method.Add, "wizardConfiguration.json")>
    Public Enum ShapeVariableSources
        CvPartnerImage
        FileSystemImagePath
        RemoteImagePath
    End Enum
End Namespace
