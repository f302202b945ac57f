' Wraps another Lucene analyzer so that every token it produces, for any field, then passes
' through an ASCII folding filter that maps accented and other non-ASCII characters to plain
' ASCII.
Imports Lucene.Net.Analysis
Imports System.IO

Namespace LibraryV2.Search
    Public Class AsciiFoldingAnalyzer
        Inherits AnalyzerWrapper

        Private ReadOnly _subAnalyzer As Analyzer
        Public Sub New(subAnalyzer As Analyzer)
            _subAnalyzer = subAnalyzer
        End Sub

        Protected Overrides Function GetWrappedAnalyzer(fieldName As String) As Analyzer
            Return _subAnalyzer
        End Function

        Protected Overrides Function WrapComponents(fieldName As String, components As TokenStreamComponents) As TokenStreamComponents
            ' Keeps the inner tokenizer and adds folding after the inner filter chain, so folding
            ' acts on tokens the wrapped analyzer has already produced.
            Return New TokenStreamComponents(components.Tokenizer, New Miscellaneous.ASCIIFoldingFilter(components.TokenStream))
        End Function
    End Class
End Namespace
