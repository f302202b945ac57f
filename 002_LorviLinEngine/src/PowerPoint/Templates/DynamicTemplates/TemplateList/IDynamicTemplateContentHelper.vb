' Lists the template presentations found from a source folder, returned as strings.
Imports System.Collections.Generic

Namespace PowerPoint.Templates.DynamicTemplates.TemplateList

    Public Interface IDynamicTemplateContentHelper

        Function GetTemplatePresentations(sourceFolder As String) As List(Of String)
    End Interface
End Namespace
