Imports Lucene.Net.Documents
Imports Lucene.Net.Index
Imports Lucene.Net.QueryParsers.Classic
Imports Lucene.Net.Search
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Search

    ''' <summary>
    ''' Searches the index the Indexer writes in the local cache folder. Each search opens a reader
    ''' on the last committed index and closes it afterwards (an IndexSearcher does not close its
    ''' reader).
    ''' </summary>
    Friend Class Searcher
        Implements IDisposable

        Private ReadOnly _configuration As Configuration
        Private ReadOnly _localCache As ILocalCache

        Public Sub New(indexParentFolder As IO.DirectoryInfo, localCache As ILocalCache)
            _configuration = New Configuration(indexParentFolder)
            _localCache = localCache
        End Sub

        ''' <summary>
        ''' True when the index cannot be read, or when it holds documents but none with the
        ''' storage unit name or folder path fields (an index written before those fields existed).
        ''' </summary>
        Public ReadOnly Property RequiresReindex As Boolean
            Get
                Try
                    Dim searcher = _configuration.GetIndexSearcher()
                    Try
                        If searcher.IndexReader.NumDocs = 0 Then Return _localCache.Content.Any(Function(unit) unit.CachedItems.Any())
                        Return searcher.Search(_configuration.GetNewFieldsQuery(), 1).TotalHits = 0
                    Finally
                        searcher.IndexReader.Dispose()
                    End Try
                Catch ex As Exception When TypeOf ex Is IndexNotFoundException OrElse TypeOf ex Is IO.IOException
                    Return True
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Every word of the input is required, as a prefix, in the name, text, storage unit name
        ''' or folder path. An empty input gives every item of the cache.
        ''' </summary>
        Public Function Search(searchInput As String) As ISearchResults
            Dim units = _localCache.Content.ToList()
            Dim words = If(searchInput, String.Empty).Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then Return SearchResults.GetAllPossibleResults(units)

            Dim queryText = String.Join(" ", words.Select(Function(word) QueryParserBase.Escape(word) & "*"))
            Dim documents As New List(Of Document)
            Try
                Dim query As Query = _configuration.GetQueryParser().Parse(queryText)
                Dim searcher = _configuration.GetIndexSearcher()
                Try
                    Dim hits = searcher.Search(query, Math.Max(1, searcher.IndexReader.MaxDoc)).ScoreDocs
                    documents.AddRange(hits.Select(Function(hit) searcher.Doc(hit.Doc)))
                Finally
                    searcher.IndexReader.Dispose()
                End Try
            Catch ex As Exception When TypeOf ex Is ParseException OrElse TypeOf ex Is BooleanQuery.TooManyClausesException OrElse TypeOf ex Is IndexNotFoundException
                Log.Error($"Search failed for ""{searchInput}""", ex)
            End Try
            Return New SearchResults(units, documents)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _configuration.Dispose()
        End Sub

    End Class

End Namespace
