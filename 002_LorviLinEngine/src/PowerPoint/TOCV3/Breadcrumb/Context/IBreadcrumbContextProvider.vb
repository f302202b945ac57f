' Gathers the IBreadcrumbContext objects into a List.
Namespace PowerPoint.TOCV3.Breadcrumb.Context
Friend Interface IBreadcrumbContextProvider
    Function GetBreadcrumbContexts() As List(Of IBreadcrumbContext)
End Interface

End Namespace
