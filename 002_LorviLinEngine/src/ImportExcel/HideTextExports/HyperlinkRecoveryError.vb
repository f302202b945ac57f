' Builds messages for hyperlinks that could not be recovered in PowerPoint shapes and table cells.
' SubHyperlinkRecoveryError appends the original content, and optionally the new content, to an
' existing message. ShapeHyperlinkRecoveryError and TableHyperlinkRecoveryError implement
' IHyperlinkRecoveryError, and each gives a message naming the shape and slide number plus a list
' of original link contents. The table variant adds the cell's row and column from its serialized
' tuple to the shape name.
Imports System.Collections.Generic
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ImportExcel.ExportPrintMode
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.HideTextExports
    Public Class SubHyperlinkRecoveryError
        ReadOnly Property OriginalContent As String
        Private ReadOnly _newContent As String

        Public Sub New(Optional originalContent As String = "", Optional newContent As String = "")
            _OriginalContent = originalContent
            _newContent = newContent
        End Sub

        ''' <summary>
        ''' Returns the message unchanged when there is no original content. Otherwise it adds the
        ''' original content on a new line, and adds the new content after ". " only when that is
        ''' non-empty. For example, "Failed" with original "A" and new "B" gives "Failed", a
        ''' newline, the formatted original-content line, then ". " and the formatted new-content
        ''' line.
        ''' </summary>
        Public Function DecoratesErrorMessage(originalErrorMessage As String) As String
            If String.IsNullOrEmpty(OriginalContent) Then
                Return originalErrorMessage
            End If

            Dim decoratedMessage As String = originalErrorMessage
            Dim decoration = String.Format(Messages.Instance.ExcelWordPptLink.PowerPointExportPrint.OriginalLinkContent, OriginalContent)
            decoratedMessage = $"{decoratedMessage}{vbNewLine}{decoration}"

            If String.IsNullOrEmpty(_newContent) Then Return decoratedMessage

            Dim newContentMessage = String.Format(Messages.Instance.ExcelWordPptLink.PowerPointExportPrint.NewContent, _newContent)
            decoratedMessage = $"{decoratedMessage}. {newContentMessage}"
            Return decoratedMessage
        End Function
    End Class

    Class ShapeHyperlinkRecoveryError
        Implements IHyperlinkRecoveryError

        Private ReadOnly _shape As MsPowerPoint.Shape
        Private ReadOnly _subHyperlinkRecoveryErrors As List(Of SubHyperlinkRecoveryError)

        Public Sub New(shape As MsPowerPoint.Shape, subHyperlinkRecoveryErrors As List(Of SubHyperlinkRecoveryError))
            _shape = shape
            _subHyperlinkRecoveryErrors = subHyperlinkRecoveryErrors
        End Sub

        Function GetErrorMessage() As String Implements IHyperlinkRecoveryError.GetErrorMessage
            ' The shape's Parent is cast to a slide, whose SlideNumber supplies the index used in
            ' the message.
            Dim slide = DirectCast(_shape.Parent, MsPowerPoint.Slide)
            Dim slideIndex = slide.SlideNumber
            ' Falls back to the localized unnamed-shape label when TryGetName returns Nothing.
            Dim shapeName = If(_shape.TryGetName(), Messages.Instance.ExcelWordPptLink.PowerPointExportPrint.UnnamedShape)
            Dim errorMessage = String.Format(Messages.Instance.ExcelWordPptLink.PowerPointExportPrint.FailedToRecoverLink, shapeName, slideIndex)
            Return errorMessage
        End Function


        Function GetOriginalContents() As List(Of String) Implements IHyperlinkRecoveryError.GetOriginalContents
            ' Gives one entry per sub-error in list order, including empty original contents.
            Return _subHyperlinkRecoveryErrors.Select(Function(e) e.OriginalContent).ToList
        End Function
    End Class

    Class TableHyperlinkRecoveryError
        Implements IHyperlinkRecoveryError

        Private ReadOnly _serializableTableLink As ExportPrintMode.SerializableTableTuple
        Private ReadOnly _table As MsPowerPoint.Table

        Public Sub New(table As MsPowerPoint.Table, serializableTableLink As ExportPrintMode.SerializableTableTuple)
            _serializableTableLink = serializableTableLink
            _table = table
        End Sub

        Function GetErrorMessage() As String Implements IHyperlinkRecoveryError.GetErrorMessage
            ' A table's Parent is its shape, and that shape's Parent is the slide.
            Dim tableAsShape = DirectCast(_table.Parent, MsPowerPoint.Shape)
            Dim tableParentSlide = DirectCast(tableAsShape.Parent, MsPowerPoint.Slide)
            Dim slideIndex = tableParentSlide.SlideNumber
            ' There is no unnamed fallback here; for example, a shape named "T1" and cell (2,3)
            ' give "T1 (2,3)".
            Dim shapeName = $"{tableAsShape.TryGetName()} ({_serializableTableLink.Item1.Row},{_serializableTableLink.Item1.Column})"
            Dim errorMessage = String.Format(Messages.Instance.ExcelWordPptLink.PowerPointExportPrint.FailedToRecoverLink, shapeName, slideIndex)
            Return errorMessage
        End Function

        Function GetOriginalContents() As List(Of String) Implements IHyperlinkRecoveryError.GetOriginalContents
            ' When Item2 is Nothing, the null-conditional yields Nothing and an empty list is
            ' returned instead.
            Return If(_serializableTableLink.Item2?.Hyperlinks.Select(Function(hl) hl.OriginalLinkContent).ToList, New List(Of String))
        End Function
    End Class
End Namespace
