' Base class for breadcrumb context providers. It holds the presentation's table-of-contents item
' and leaves GetBreadcrumbContexts to subclasses. GetRegularSlides narrows that item's slides to
' those whose type is Slide.
Namespace PowerPoint.TOCV3.Breadcrumb.Context
    Friend MustInherit Class BreadcrumbContextProviderBase
        Implements IBreadcrumbContextProvider

        Protected ReadOnly PresentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem

        Public Sub New(presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem)
            Me.PresentationAsTocItem = presentationAsTocItem
        End Sub

        Public MustOverride Function GetBreadcrumbContexts() As List(Of IBreadcrumbContext) Implements IBreadcrumbContextProvider.GetBreadcrumbContexts

        ''' <summary>
        ''' Return the regular slides of the current Agenda Presentation, therefore excluding restart slides.
        ''' </summary>
        Protected Function GetRegularSlides() As List(Of PowerpointToolbox.TOCV3.SlideAsTocItem)
            ' Items of any other type are dropped. The order follows the dictionary's Values
            ' enumeration, and the result is an empty list when nothing matches.
            Dim regularSlides = PresentationAsTocItem.SlideItems.Values _
                .Where(Function(item) item.Type = PowerpointToolbox.TOCV3.TocItem.TocItemType.Slide) _
                .ToList()
            Return regularSlides
        End Function

    End Class
End Namespace
