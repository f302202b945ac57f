' Wraps another breadcrumb text replacer. After the inner replacer writes the text, the shape is
' set to auto-size so its width follows the text. Its last run is then shortened with an ellipsis
' until the shape is no wider than before. Auto-size is then switched off and the saved width and
' height are restored.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers
    Friend Class WithTextTrimming
        Implements IBreadcrumbTextReplacer
        Const EllipsisCharacter As String = "…"

        Private ReadOnly _textReplacer As IBreadcrumbTextReplacer

        Public Sub New(textReplacer As IBreadcrumbTextReplacer)
            Me._textReplacer = textReplacer
        End Sub

        Public Sub ReplaceBreadcrumbText(breadcrumbShape As Microsoft.Office.Interop.PowerPoint.Shape, section As PowerpointToolbox.TOCV3.Section) Implements IBreadcrumbTextReplacer.ReplaceBreadcrumbText
            _textReplacer.ReplaceBreadcrumbText(breadcrumbShape, section)
            TrimShapeText(breadcrumbShape)
        End Sub

        Private Shared Sub TrimShapeText(breadcrumbShape As Microsoft.Office.Interop.PowerPoint.Shape)
            Dim width As Single = breadcrumbShape.Width
            Dim height As Single = breadcrumbShape.Height

            ' While auto-size is on, the shape's width tracks its text, and that width is what the
            ' loop measures.
            breadcrumbShape.TextFrame.AutoSize = Microsoft.Office.Interop.PowerPoint.PpAutoSize.ppAutoSizeShapeToFitText
            TrimTextUntilItFitsBreadcrumb(breadcrumbShape, width)
            breadcrumbShape.TextFrame.AutoSize = Microsoft.Office.Interop.PowerPoint.PpAutoSize.ppAutoSizeNone

            breadcrumbShape.Width = width
            breadcrumbShape.Height = height
        End Sub

        ''' <summary>
        ''' Trim the given text until it fits the breadcrumb width.
        ''' </summary>
        Friend Shared Sub TrimTextUntilItFitsBreadcrumb(breadcrumbShape As Microsoft.Office.Interop.PowerPoint.Shape, targetShapeWidth As Single)
            Dim breadcrumbTextRange As Microsoft.Office.Interop.PowerPoint.TextRange = breadcrumbShape.GetTextRangeOrNothing
            Dim runs As List(Of Microsoft.Office.Interop.PowerPoint.TextRange) = breadcrumbTextRange?.RunList
            Dim run As Microsoft.Office.Interop.PowerPoint.TextRange

            ' The loop stops once the shape fits or the text is two characters or shorter. For
            ' example, a last run "Overview" becomes "Overvi…" and then "Overv…", so each pass
            ' removes one character net.
            Do While breadcrumbShape.Width > targetShapeWidth AndAlso breadcrumbShape.Text().Length > 2
                run = runs.Last
                Dim newText As String = BuildBreadcrumbText(run)
                run.SetRunText(newText)
                ' When a run shrinks to the bare ellipsis, that run is deleted and the ellipsis
                ' moves to the end of the preceding run.
                If newText.TrimStart() = EllipsisCharacter Then
                    run.Delete()
                    runs.Remove(run)
                    run = runs.Last
                    run.SetRunText(TrimAppendEllipsis(run.Text))
                End If
            Loop
        End Sub

        Private Shared Function BuildBreadcrumbText(textRange As Microsoft.Office.Interop.PowerPoint.TextRange) As String
            ' A one-character run becomes just the ellipsis, which the loop then treats as an
            ' emptied run.
            If textRange.Text.Length = 1 Then Return EllipsisCharacter

            Dim textToTrim As String = textRange.Text.Substring(0, textRange.Text.Length - 2)
            Dim trimmedText = TrimAppendEllipsis(textToTrim)
            Return trimmedText
        End Function

        Private Shared Function TrimAppendEllipsis(text As String) As String
            Return text.TrimEnd() + EllipsisCharacter
        End Function
    End Class
End Namespace
