' Builds the scripting context for a section as a placeholder slide item, constructed with (0, 0),
' whose only link is its parent section.
Namespace PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers
    Friend Class SectionScriptingToolContextProvider
        Implements IScriptingToolContextProvider

        Protected Overloads Function GetScriptingToolContext(section As PowerpointToolbox.TOCV3.Section) As PowerpointToolbox.TOCV3.SlideAsTocItem Implements IScriptingToolContextProvider.GetScriptingToolContext
            Dim slide As New PowerpointToolbox.TOCV3.SlideAsTocItem(0, 0)
            slide.ParentSection = section
            Return slide
        End Function
    End Class
End Namespace
