' Kinds of input control a wizard field can use, from a plain text box and combo boxes to search
' bars with single or multiple selection.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.WizardFields
    <Serializable(), SerializedIn("Configuration", Method.Add, "wizardConfiguration.json")>
    Public Enum ControlTypes
        TextBox
        ComboBox
        HierarchicalPairs
        SearchBar
        SearchBarMultiSelection
        ComboBoxFilter
        Path
    End Enum
End Namespace
