Imports System.Windows.Controls
Imports System.Windows.Documents

Namespace WordToolbox.Template
''' <summary>
''' Reads and writes the whole text of a WPF RichTextBox, as the AutoDoc option comments keep it.
''' </summary>
Friend NotInheritable Class RichTextBoxHelper
    Private Sub New()
    End Sub

    Public Shared Function GetText(richTextBox As RichTextBox) As String
        Return New TextRange(richTextBox.Document.ContentStart, richTextBox.Document.ContentEnd).Text.TrimEnd(ControlChars.Cr, ControlChars.Lf)
    End Function

    Public Shared Sub SetText(richTextBox As RichTextBox, text As String)
        richTextBox.Document.Blocks.Clear()
        richTextBox.Document.Blocks.Add(New Paragraph(New Run(text)))
    End Sub
End Class
End Namespace
