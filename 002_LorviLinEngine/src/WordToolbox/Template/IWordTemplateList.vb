' Contract for the persisted Word template list: it exposes the templates and a change handler and
' can Save itself, and its attributes record binary storage as latest and JSON as legacy.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange

Namespace WordToolbox.Template

    <SerializedIn("WordTemplateListPersistence", Method.Latest, "WordTemplateList.bin file")>
    <SerializedIn("WordTemplateListPersistence", Method.Legacy, "WordTemplateList.json file")>
    Public Interface IWordTemplateList : Inherits IConfigurationVersion
        Property TemplatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler

        Sub Save()

        ReadOnly Property TemplateList As List(Of WordTemplate)

    End Interface

End Namespace
