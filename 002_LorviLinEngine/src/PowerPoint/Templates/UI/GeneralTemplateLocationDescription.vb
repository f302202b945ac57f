' Implements ITemplateLocationDescription without declaring any members, so it carries no name or
' path.
Namespace PowerPoint.Templates.UI
Public Class GeneralTemplateLocationDescription
    Implements ITemplateLocationDescription

End Class
End Namespace
