' Produces one slide filter view model per slide, taking the slides from the supplied delegate.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters.FilterViewModels

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModelSource
Public Class SlideFilterViewModelSource
    Implements IFilterViewModelSource

    ReadOnly _getSlides As Func(Of List(Of Microsoft.Office.Interop.PowerPoint.Slide))

    Sub New(getSlides As Func(Of List(Of Microsoft.Office.Interop.PowerPoint.Slide)))
        _getSlides = getSlides
    End Sub

    Public Function GetFilters() As List(Of IFilterViewModel) Implements IFilterViewModelSource.GetFilters
        ' The delegate runs on every call, so the options match the slides at that moment rather
        ' than at construction.
        Dim slides = _getSlides.Invoke()
        Return slides.Select(Function(s) New SlideFilterViewModel(s)).Cast(Of IFilterViewModel).ToList()
    End Function
End Class
End Namespace
