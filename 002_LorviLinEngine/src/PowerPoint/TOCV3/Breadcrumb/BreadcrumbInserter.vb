Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.TOCV3.Breadcrumb.Context
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.TOCV3.Breadcrumb
    ''' <summary>
    ''' Puts the breadcrumb on the content slides of each context: one copy of a breadcrumb shape
    ''' per section (or subsection) the context shows, in its order, side by side from the template
    ''' shape's place. The slide's own section gets the current-section shape, the others the
    ''' other-sections shape; the context's replacer writes each one's text.
    ''' </summary>
    Friend Class BreadcrumbInserter
        Private Const BreadcrumbTagKey As String = "LORVILINBREADCRUMB"

        Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem
        Private ReadOnly _breadcrumbShapes As Dictionary(Of BreadcrumbShapeType, BreadcrumbShape)
        Private ReadOnly _uiDispatcher As Tools.Async.IThreadDispatcher
        Private ReadOnly _contextProvider As IBreadcrumbContextProvider

        ''' <summary>
        ''' The status display is not written to: the refresh step shows its own label.
        ''' </summary>
        Public Sub New(presentationAsTocItem As IPresentationAsTocItem,
                       breadcrumbShapes As Dictionary(Of BreadcrumbShapeType, BreadcrumbShape),
                       uiDispatcher As Tools.Async.IThreadDispatcher,
                       statusDisplay As IStatusDisplay,
                       contextProvider As IBreadcrumbContextProvider)
            _presentationAsTocItem = presentationAsTocItem
            _breadcrumbShapes = breadcrumbShapes
            _uiDispatcher = uiDispatcher
            _contextProvider = contextProvider
        End Sub

        ''' <summary>
        ''' Deletes every breadcrumb shape this inserter put on the slides.
        ''' </summary>
        Public Shared Sub RemoveBreadcrumb(presentationAsTocItem As IPresentationAsTocItem)
            For Each slide As Slide In presentationAsTocItem.Pres.Slides
                Dim breadcrumbShapes = slide.Shapes.Cast(Of Shape)().Where(Function(shape) shape.Tags(BreadcrumbTagKey) <> String.Empty).ToList()
                breadcrumbShapes.ForEach(Sub(shape) shape.Delete())
            Next
        End Sub

        Public Sub Insert()
            For Each breadcrumbContext In _contextProvider.GetBreadcrumbContexts()
                For Each slideItem In breadcrumbContext.SlidesInCurrentSectionOrSubsection
                    _uiDispatcher.Dispatch(Sub() InsertOn(slideItem, breadcrumbContext))
                Next
            Next
        End Sub

        Private Sub InsertOn(slideItem As SlideAsTocItem, breadcrumbContext As IBreadcrumbContext)
            Dim slide = _presentationAsTocItem.Pres.Slides(slideItem.currentSlideIndex)
            If Not _presentationAsTocItem.ShouldContentSlideContainRemindersOrBreadcrumbs(slide) Then Return

            Dim currentId = breadcrumbContext.GetParentSlideId(slideItem)
            Dim nextLeft As Single? = Nothing
            For Each entry In breadcrumbContext.OrderedSectionsOrSubsectionsVisibleFromCurrent
                If entry.Value Is Nothing Then Continue For
                Dim type = If(entry.Value.UID = currentId, BreadcrumbShapeType.CurrentSection, BreadcrumbShapeType.OthersSections)
                Dim shape = _breadcrumbShapes(type).PasteShape(slide)
                shape.Tags.Add(BreadcrumbTagKey, BreadcrumbTagKey)
                breadcrumbContext.BreadcrumbTextReplacer.ReplaceBreadcrumbText(shape, entry.Value)
                If nextLeft.HasValue Then shape.Left = nextLeft.Value
                nextLeft = shape.Left + shape.Width
            Next
        End Sub
    End Class
End Namespace
