Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.AzureOpenAI
    ''' <summary>
    ''' The text the AI generators take from PowerPoint's selection.
    ''' </summary>
    Public Module ExtensionsForAIInput
        ''' <summary>
        ''' The selected text; with shapes selected, the texts of those that hold text, one a
        ''' paragraph; otherwise an empty string.
        ''' </summary>
        <Extension>
        Public Function GetInputFromSelection(selection As Selection) As String
            If selection Is Nothing Then Return String.Empty
            Select Case selection.Type
                Case PpSelectionType.ppSelectionText
                    Return selection.TextRange.Text
                Case PpSelectionType.ppSelectionShapes
                    Dim texts = selection.ShapeRange.Cast(Of Shape)().
                        Where(Function(shape) shape.HasTextFrame = Microsoft.Office.Core.MsoTriState.msoTrue).
                        Select(Function(shape) shape.TextFrame.TextRange.Text).
                        Where(Function(text) text.Length > 0)
                    Return String.Join(vbCr, texts)
            End Select
            Return String.Empty
        End Function
    End Module
End Namespace
