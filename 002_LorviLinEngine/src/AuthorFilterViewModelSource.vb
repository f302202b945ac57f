Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters.FilterViewModels

Public Class AuthorFilterViewModelSource
    Implements ExcelExport.ExcelLinkManager.Filters.FilterViewModelSource.IFilterViewModelSource

    Private ReadOnly _linksRepository As ExcelExport.ExcelLinkManager.Repository.CachingLinkRepository

    ''' <summary>
    ''' Creates a new instence of <see cref="AuthorFilterViewModelSource"/>
    ''' </summary>
    ''' <param name="linksRepository">The <see cref="ExcelExport.ExcelLinkManager.Repository.CachingLinkRepository"/> providing author information</param>
    Public Sub New(linksRepository As ExcelExport.ExcelLinkManager.Repository.CachingLinkRepository)
        _linksRepository = linksRepository
    End Sub

    ''' <value> A list of <see cref=" AuthorFilterViewModel"/> representing each author of a link in the <see cref="_linksRepository"/> </value>
    Public Function GetFilters() As List(Of IFilterViewModel) Implements ExcelExport.ExcelLinkManager.Filters.FilterViewModelSource.IFilterViewModelSource.GetFilters
        Dim authors = _linksRepository.AllLinkUpdateAuthors
        ' Cast turns the sequence into IFilterViewModel so that ToList yields the List(Of
        ' IFilterViewModel) the interface requires.
        Return authors.Select(Function(author) New AuthorFilterViewModel(author)).Cast(Of IFilterViewModel).ToList
    End Function
End Class
