' Represents a template by its file path alone; the constructor fills the read-only TemplatePath
' override from the given file name.
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.DynamicTemplates.TemplateList
    Public Class DynamicTemplate
        Inherits TemplateBase

        Public Sub New(fileName As String)
            _TemplatePath = fileName
        End Sub

        Friend Overrides ReadOnly Property TemplatePath As String
    End Class
End Namespace
