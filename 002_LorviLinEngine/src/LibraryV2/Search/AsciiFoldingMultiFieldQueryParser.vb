' Builds multi-field queries in which prefix terms are first run through the analyzer, because the
' classic parser leaves prefix terms unanalyzed. With a folding analyzer, an accented prefix such
' as "café*" can then match folded index terms.
Imports Lucene.Net.Search
Imports Lucene.Net.QueryParsers.Classic
Imports Lucene.Net.Analysis
Imports Lucene.Net.Util
Imports LorviLin.Common.Logging
Imports System.IO

Namespace LibraryV2.Search
    Public Class AsciiFoldingMultiFieldQueryParser
        Inherits MultiFieldQueryParser

        Private ReadOnly _analyzer As Analyzer
        Public Sub New(matchVersion As LuceneVersion, fields As String(), analyzer As Analyzer)
            MyBase.New(matchVersion, fields, analyzer)
            _analyzer = analyzer
        End Sub

        Protected Overrides Function GetPrefixQuery([field] As String, termStr As String) As Query
            Dim tokenized = termStr
            Dim tokenStream As TokenStream = Nothing
            Try
                tokenStream = _analyzer.GetTokenStream([field], New StringReader(tokenized))
                Dim termAttribute = tokenStream.AddAttribute(Of TokenAttributes.ICharTermAttribute)()
                tokenStream.Reset()
                ' Only the last token survives. If the term splits into several tokens, the prefix
                ' query uses the final one, and if it yields no tokens the raw term is kept.
                While tokenStream.IncrementToken()
                    tokenized = termAttribute.ToString()
                End While
            Catch ex As IOException
                ' On a read failure the unfiltered term is logged and still used for the prefix
                ' query.
                Log.[Error]($"Failed to filter search query token {tokenized}", ex)
            Finally
                If tokenStream IsNot Nothing Then tokenStream.Dispose()
            End Try
            Return MyBase.GetPrefixQuery([field], tokenized)
        End Function
    End Class
End Namespace
