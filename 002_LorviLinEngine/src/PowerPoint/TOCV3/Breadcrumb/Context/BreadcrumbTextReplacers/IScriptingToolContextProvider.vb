' Returns the SlideAsTocItem context for a section or subsection, both of which are passed as a
' Section.
Namespace PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers
Friend Interface IScriptingToolContextProvider
    Function GetScriptingToolContext(sectionOrSubsection As PowerpointToolbox.TOCV3.Section) As PowerpointToolbox.TOCV3.SlideAsTocItem
End Interface

End Namespace
