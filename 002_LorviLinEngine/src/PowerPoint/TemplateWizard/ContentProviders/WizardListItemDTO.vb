Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.ContentProviders

    ''' <summary>
    ''' Data Transfer Object to describe a Template Wizard list item
    ''' </summary>
    <Serializable> <SerializedIn("Configuration", Method.Json, "wizardConfiguration.json")>
    <JsonObject(ItemRequired:=Newtonsoft.Json.Required.Always)>
    Public Class WizardListItemDTO

        ''' <summary>
        ''' The key of the list item
        ''' </summary>
        Public Property Key As String

        ''' <summary>
        ''' The display name of the list item
        ''' </summary>
        Public Property DisplayName As String

    End Class

    ''' <summary>
    ''' Key/Value pair where key is a string designating a member item name and value is a string designating a member item value
    ''' </summary>
    Public Class ItemMembersValueByName

        Inherits Dictionary(Of String, String)

        ''' <summary>
        ''' Member names are looked up ignoring case, so "Name" and "name" address the same entry.
        ''' </summary>
        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        ''' <summary>
        ''' Copies the entries but always uses case-insensitive keys, whatever comparer the source
        ''' had; source keys that differ only by case make this constructor throw.
        ''' </summary>
        Public Sub New(dictionary As Dictionary(Of String, String))
            MyBase.New(dictionary, StringComparer.OrdinalIgnoreCase)
        End Sub

    End Class

End Namespace
