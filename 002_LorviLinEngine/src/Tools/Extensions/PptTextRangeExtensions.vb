Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="TextRange"/>: its runs, paragraphs and link.
    ''' </summary>
    Public Module PptTextRangeExtensions

        <Extension>
        Public Function RunList(textRange As TextRange) As List(Of TextRange)
            Dim runs As New List(Of TextRange)
            For index As Integer = 1 To textRange.Runs().Count
                runs.Add(textRange.Runs(index))
            Next
            Return runs
        End Function

        <Extension>
        Public Function ParagraphList(textRange As TextRange) As List(Of TextRange)
            Dim paragraphs As New List(Of TextRange)
            For index As Integer = 1 To textRange.Paragraphs().Count
                paragraphs.Add(textRange.Paragraphs(index))
            Next
            Return paragraphs
        End Function

        ''' <summary>
        ''' The link that a click on the text follows.
        ''' </summary>
        <Extension>
        Public Function Hyperlink(textRange As TextRange) As Hyperlink
            Return textRange.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink
        End Function

        <Extension>
        Public Sub SetRunText(run As TextRange, text As String)
            run.Text = text
        End Sub

        ''' <summary>
        ''' The shape that holds the text, or Nothing for text outside a shape.
        ''' </summary>
        <Extension>
        Public Function TryGetParentShape(textRange As TextRange) As Shape
            Try
                Return TryCast(TryCast(textRange.Parent, TextFrame)?.Parent, Shape)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Module
End Namespace
