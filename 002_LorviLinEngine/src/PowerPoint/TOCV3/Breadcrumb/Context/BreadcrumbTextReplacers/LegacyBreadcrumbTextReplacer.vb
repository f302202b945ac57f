' Writes the section's name as the breadcrumb shape's whole text through the SetText extension,
' with no scripting or trimming.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers
    Friend Class LegacyBreadcrumbTextReplacer
        Implements IBreadcrumbTextReplacer

        Public Sub ReplaceBreadcrumbText(breadcrumbShape As Microsoft.Office.Interop.PowerPoint.Shape, section As PowerpointToolbox.TOCV3.Section) Implements IBreadcrumbTextReplacer.ReplaceBreadcrumbText
            breadcrumbShape.SetText(section.Name)
        End Sub
    End Class
End Namespace
