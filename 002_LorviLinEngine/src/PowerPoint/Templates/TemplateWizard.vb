' Handler signature taking the sending BaseTemplateEditor and an interop PowerPoint presentation.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Templates
    Public Delegate Sub TemplatePotxActivatedEventHandler(sender As BaseTemplateEditor, pres As Microsoft.Office.Interop.PowerPoint.Presentation)

End Namespace
