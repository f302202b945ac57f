Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy

    ''' <summary>
    ''' An immutable record of where a paste landed. UndoPastedText uses TextRangeIndex as the end
    ''' of the pasted text.
    ''' </summary>
    Public Class SelectionContextAfterPaste
        Implements ISelectionContextAfterPaste
#Region "Constructor"

        ''' <summary>
        ''' Builds a SelectionContextAfterPaste instance
        ''' </summary>
        ''' <param name="pastedShape">The shape which contained the pasted text</param>
        ''' <param name="textRangeIndex">The first character index of the pasted text</param>
        Public Sub New(pastedShape As Microsoft.Office.Interop.PowerPoint.Shape, textRangeIndex As Integer)
            _PastedShape = pastedShape
            _TextRangeIndex = textRangeIndex
        End Sub
#End Region

#Region " Getter"
        Public ReadOnly Property PastedShape As Microsoft.Office.Interop.PowerPoint.Shape Implements ISelectionContextAfterPaste.PastedShape
        Public ReadOnly Property TextRangeIndex As Integer Implements ISelectionContextAfterPaste.TextRangeIndex
#End Region
    End Class
End Namespace
