' Overwrites the text of PowerPoint shapes with a fixed replacement string while keeping line
' breaks and any run that carries an engine hyperlink. Replace checks for a text frame, then walks
' the frame's text runs one by one, so each run keeps its formatting while only its characters
' change. GetNewText does the per-run work: it splits on line-break characters and masks each
' piece with a prefix of the replacement string.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Anonymizing
    Class TextReplacer
        Private ReadOnly _replaceBy As String, _
                         _replaceByLength As Integer
        Sub New(replaceBy As String)
            _replaceBy = replaceBy
            _replaceByLength = _replaceBy.Length
        End Sub

        Function GetNewText(text As String) As String
            Dim linebreaks As String() = {vbCr, vbLf, vbVerticalTab}
            ' The capture group makes Regex.Split keep the break characters as their own elements,
            ' so they can be put back unchanged.
            Dim pattern As String = "(" & String.Join("|", linebreaks.Select(Function(d) Regex.Escape(d)).ToArray()) & ")"
            Dim parts As String() = Regex.Split(text, pattern)
            parts = parts.Select(Function(part)
                                     If linebreaks.Contains(part) Then Return part
                                     'in some cases a textrange can contain many paragraphs. We loop these too even though technically a TextRange never contains a new paragraph
                                     Return _replaceBy.Substring(0, Math.Min(_replaceByLength, part.Length))
                                 End Function).ToArray()
            Return String.Join("", parts)
        End Function

        Sub Replace(shape As Shape)
            If TryHasTextFrame(shape) Then
                ReplaceInTextFrame(shape)
            End If
        End Sub

        Private Shared Function TryHasTextFrame(shape As Shape) As Boolean
            Try
                Return CBool(shape.HasTextFrame)
            Catch
                Return False
            End Try
        End Function

        Private Sub ReplaceInTextFrame(shape As Shape)
            Dim textFrame = shape.TextFrame
            If CBool(textFrame.HasText) Then
                ReplaceInTextRange(textFrame.TextRange)
            End If
        End Sub

        Private Sub ReplaceInTextRange(textRange As TextRange)
            For Each run As TextRange In textRange.Runs
                ReplaceInRun(run)
            Next
        End Sub

        Private Sub ReplaceInRun(run As TextRange)
            Dim hyperlink = run.Hyperlink
            ' Runs that carry a LorviLin hyperlink keep their text.
            If Not IsLorviLinLink(hyperlink) Then
                ReplaceText(run)
            End If
        End Sub

        Private Shared Function IsLorviLinLink(hyperlink As Hyperlink) As Boolean
            'Dont replace LorviLin links
            Return hyperlink IsNot Nothing AndAlso
                (hyperlink.SubAddress IsNot Nothing OrElse hyperlink.Address IsNot Nothing) AndAlso
                ExportedPowerPointHyperlink.IsLorviLinHyperlink(hyperlink)
        End Function

        Private Sub ReplaceText(run As TextRange)
            Dim textToSet = run.Text
            textToSet = GetNewText(textToSet)
            run.SetRunText(textToSet)
        End Sub
    End Class
End Namespace
