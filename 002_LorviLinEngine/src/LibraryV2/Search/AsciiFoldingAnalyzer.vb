Imports Lucene.Net.Analysis
Imports System.IO

Namespace LibraryV2.Search
    ''' <summary>
    ''' Folds accented characters to ASCII after the wrapped analyzer runs, so "é" matches "e".
    ''' </summary>
    Public Class AsciiFoldingAnalyzer
        Inherits Analyzer

        Private ReadOnly _subAnalyzer As Analyzer
        Public Sub New(subAnalyzer As Analyzer)
            _subAnalyzer = subAnalyzer
        End Sub

        Public Overrides Function TokenStream(fieldName As String, reader As TextReader) As TokenStream
            Dim stream As TokenStream = _subAnalyzer.TokenStream(fieldName, reader)
            stream = New ASCIIFoldingFilter(stream)
            Return stream
        End Function
    End Class
End Namespace
