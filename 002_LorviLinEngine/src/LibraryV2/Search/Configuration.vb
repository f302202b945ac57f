' Holds the Lucene settings that indexing and searching share: the field name constants, the index
' location, and one analyzer. The writer and the query parsers both use that same analyzer, so
' indexed terms and query terms are processed alike. An owner creates one instance and asks it for
' a writer, searcher or parser. It should be disposed only after any writer from it is closed,
' because Dispose releases the analyzer and directory.
Imports Lucene.Net.Analysis
Imports Lucene.Net.Analysis.Standard
Imports Lucene.Net.Index
Imports Lucene.Net.QueryParsers
Imports Lucene.Net.Search
Imports Lucene.Net.Store
Imports Lucene.Net.Util

Namespace LibraryV2.Search

    Friend Class Configuration
        Implements IDisposable

        Public Const IdFieldName As String = "Id"

        Public Const NameFieldName As String = "Name"

        Public Const TextFieldName As String = "Text"

        Public Const ItemIndexFieldName As String = "ItemIndex"

        Public Const StorageUnitNameFieldName As String = "StorageUnitName"

        Public Const FolderPathFieldName As String = "ConfigurationFilePath"

        Private ReadOnly _version As LuceneVersion = LuceneVersion.LUCENE_30

        Private ReadOnly _directory As FSDirectory

        Private ReadOnly _analyzer As Analyzer


        Public Sub New(ByVal indexParentFolder As IO.DirectoryInfo)
            Dim indexFolder = New IO.DirectoryInfo(IO.Path.Combine(indexParentFolder.FullName, "index"))
            _directory = FSDirectory.Open(indexFolder)
            ' An empty stop-word set keeps common words such as "the" indexed and searchable,
            ' since the standard analyzer would otherwise drop them.
            _analyzer = New AsciiFoldingAnalyzer(New StandardAnalyzer(_version, Lucene.Net.Analysis.Util.CharArraySet.EMPTY_SET))
        End Sub


        Public Function GetIndexWriter() As IndexWriter
            ' Opening a writer takes the index write lock, so only one writer can be open on this
            ' folder at a time. No field length limit is set, so long texts are not truncated.
            Return New IndexWriter(_directory, New IndexWriterConfig(_version, _analyzer))
        End Function


        Public Function GetIndexSearcher() As IndexSearcher
            ' The reader sees the index as of its last commit, so changes still buffered in a
            ' writer stay invisible until that writer commits.
            Return New IndexSearcher(DirectoryReader.Open(_directory))
        End Function


        Public Function GetQueryParser() As AsciiFoldingMultiFieldQueryParser
            Dim parsers() As String = {NameFieldName, TextFieldName, StorageUnitNameFieldName, FolderPathFieldName}
            Dim multiFieldQueryParser = New AsciiFoldingMultiFieldQueryParser(_version, parsers, _analyzer)
            With multiFieldQueryParser
                ' AND makes every query term required. The scoring rewrite expands wildcard and
                ' prefix terms into scored boolean clauses, and it throws once that expansion
                ' exceeds the boolean clause limit.
                .DefaultOperator = Classic.Operator.AND
                .MultiTermRewriteMethod = MultiTermQuery.SCORING_BOOLEAN_QUERY_REWRITE
            End With
            Return multiFieldQueryParser
        End Function


        Public Function GetNewFieldsQuery() As Query
            Dim fields() As String = {StorageUnitNameFieldName, FolderPathFieldName}
            ' Leading wildcards must be enabled because the whole query text is the bare wildcard
            ' "*", parsed against just the storage unit name and folder path fields.
            Dim multiFieldQueryParser = New AsciiFoldingMultiFieldQueryParser(_version, fields, _analyzer) With {.AllowLeadingWildcard = True}
            Dim query = multiFieldQueryParser.Parse("*")
            Return query
        End Function


        Public Sub Dispose() Implements IDisposable.Dispose
            _analyzer.Dispose()
            _directory.Dispose()
        End Sub

    End Class

End Namespace
