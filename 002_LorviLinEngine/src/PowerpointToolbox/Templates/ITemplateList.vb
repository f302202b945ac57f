' Keeps the static and dynamic template lists, each keyed by a string ID, and signals template and
' style changes through the inherited interface. Its members fill the lists, add or remove a
' template, move one in a shift direction, set the default and save. JsonIgnore marks both
' dictionaries to be left out of JSON.
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Namespace PowerpointToolbox.Templates
Public Interface ITemplateList
    Inherits ITriggersTemplatesAndStylesChange
    Sub FillTemplateLists()
    Sub UpdateListsAndSave()
    Sub Save()
    Sub AddTemplateToList(ByVal template As Template)
    Function GetTemplateListDefault() As TemplateListDefault
    Sub RemoveTemplateFromLists(template As Template)
    Sub MoveTemplate(id As String, direction As ShiftDirection)
    Sub SetAsDefault(id As String)
    <Newtonsoft.Json.JsonIgnore>
    ReadOnly Property StaticTemplateListById As Dictionary(Of String, Template)
    <Newtonsoft.Json.JsonIgnore>
    ReadOnly Property DynamicTemplateList As Dictionary(Of String, Template)
    ReadOnly Property AllTemplates As List(Of Template)
End Interface
End Namespace
