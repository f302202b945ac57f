' Kinds of content provider a wizard configuration can name, marked with SerializedIn for
' wizardConfiguration.json.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.ContentProviders
    <Serializable(), SerializedIn("Configuration", Method.Add, "wizardConfiguration.json")>
    Public Enum ContentProviderTypes
        ''' <summary>
        ''' Empty is pinned to -1, so FromWizardField takes 0 and each later member counts up by one
        ''' from there.
        ''' </summary>
        Empty = -1
        FromWizardField
        FromApi
        FromDate
        FromTwoApiMethods
        FromWizardFieldHierarchicalPair
        FromCvPartner
        FromPresentation
        FromConfigList
        FromCsvFile
    End Enum
End Namespace
