Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.CrossReferencing.Preview
    ''' <summary>
    ''' Where a text selection lies in the whole text of its shape; indexes are 0-based.
    ''' </summary>
    Public NotInheritable Class SelectionHelper
        Private Sub New()
        End Sub

        ''' <summary>The whole text of the shape holding the selected text.</summary>
        Public Shared Function GetWholeRange(selection As Selection) As TextRange
            Return selection.ShapeRange(1).TextFrame.TextRange
        End Function

        Public Shared Function GetWholeText(selection As Selection) As String
            Return GetWholeRange(selection).Text
        End Function

        ''' <summary>The index just after the selected text (the cursor's, when nothing is selected).</summary>
        Public Shared Function GetSelectionEndIndex(selection As Selection) As Integer
            Dim selectedText = selection.TextRange
            Return selectedText.Start - GetWholeRange(selection).Start + selectedText.Length
        End Function
    End Class
End Namespace
