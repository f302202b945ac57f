' Replaces the text of a breadcrumb shape using the given Section.
Namespace PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers
Friend Interface IBreadcrumbTextReplacer
    Sub ReplaceBreadcrumbText(breadcrumbShape As Microsoft.Office.Interop.PowerPoint.Shape, section As PowerpointToolbox.TOCV3.Section)
End Interface
End Namespace
