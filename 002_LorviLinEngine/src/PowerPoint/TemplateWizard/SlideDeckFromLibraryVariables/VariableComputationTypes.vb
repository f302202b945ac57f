' Kinds of variable computation a configuration can name; selection from a correspondence table is
' the only member.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
    <Serializable(), SerializedIn("Configuration", Method.Add, "wizardConfiguration.json")>
    Public Enum VariableComputationTypes
        SelectFromCorrespondanceTable
    End Enum
End Namespace
