' Builds the scripting context for a subsection as a placeholder slide item, constructed with (0,
' 0), linked to the subsection and to that subsection's parent section.
Namespace PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers
    Friend Class SubsectionScriptingToolContextProvider
        Implements IScriptingToolContextProvider

        Protected Overloads Function GetScriptingToolContext(section As PowerpointToolbox.TOCV3.Section) As PowerpointToolbox.TOCV3.SlideAsTocItem Implements IScriptingToolContextProvider.GetScriptingToolContext
            ' This is an implicit conversion, so a section that is not a SubSection fails here at
            ' run time.
            Dim sectionAsSubSection As PowerpointToolbox.TOCV3.SubSection = section
            Dim slide As New PowerpointToolbox.TOCV3.SlideAsTocItem(0, 0)
            slide.ParentSubSection = sectionAsSubSection
            slide.ParentSection = sectionAsSubSection.ParentSection
            Return slide
        End Function
    End Class
End Namespace
