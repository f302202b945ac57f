Namespace PowerPoint.Templates.UI
''' <summary>
''' Describes where a template location lives (the general templates or a library); the type of
''' the description tells them apart.
''' </summary>
Public Interface ITemplateLocationDescription
End Interface
End Namespace
