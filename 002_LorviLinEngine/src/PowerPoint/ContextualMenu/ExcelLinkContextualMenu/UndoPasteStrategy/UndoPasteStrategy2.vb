#Region "Imports"

Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
#End Region


Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy

    ''' <summary>
    ''' Clears all of the shape's text, not only the pasted part. The factory uses this for a cell
    ''' pasted into a single selected shape outside edition mode.
    ''' </summary>
    Public Class UndoWholeTextRangeText
        Implements IUndoPasteStrategy

        Private ReadOnly _pastedShape As Microsoft.Office.Interop.PowerPoint.Shape

        ''' <summary>
        ''' Builds a UndoWholeTextRangeText instance
        ''' </summary>
        ''' <param name="pastedShape">The shape which contained the pasted text</param>
        Public Sub New(pastedShape As Microsoft.Office.Interop.PowerPoint.Shape)
            _pastedShape = pastedShape
        End Sub

        ''' <summary>
        ''' Undo the latest paste by entering an empty string in the text of the pasted shape
        ''' </summary>
        Public Sub UndoPaste() Implements IUndoPasteStrategy.UndoPaste

            _pastedShape.TextFrame.TextRange.Text = String.Empty
            ' Leaves the emptied text range selected in the shape.
            _pastedShape.TextFrame.TextRange.Select()
        End Sub
    End Class


    ''' <summary>
    ''' Deletes the whole pasted shape. The factory falls back to this for any case it does not
    ''' match more precisely.
    ''' </summary>
    Public Class UndoPastedImage
        Implements IUndoPasteStrategy

        Private ReadOnly _pastedShape As Microsoft.Office.Interop.PowerPoint.Shape

        Public Sub New(pastedShape As Microsoft.Office.Interop.PowerPoint.Shape)
            _pastedShape = pastedShape
        End Sub

        Public Sub UndoPaste() Implements IUndoPasteStrategy.UndoPaste
            _pastedShape.Delete()
        End Sub
    End Class

    Public Class UndoPastedText
        Implements IUndoPasteStrategy

        Private ReadOnly _pastedShape As Microsoft.Office.Interop.PowerPoint.Shape
        Private ReadOnly _textRangeIndexBeforePaste As Integer
        Private ReadOnly _textRangeIndexAfterPaste As Integer
#Region "Constructor"

        ''' <summary>
        ''' Builds an UndoPastedText instance
        ''' </summary>
        ''' <param name="pastedShape">The shape which contained the pasted text</param>
        ''' <param name="textRangeIndexBeforePaste">The character index of the first character of the text in the element in which the contextual menu paste was launched</param>
        ''' <param name="textRangeIndexAfterPaste">The character index before the first character of the pasted text</param>
        Public Sub New(pastedShape As Microsoft.Office.Interop.PowerPoint.Shape,
                       textRangeIndexBeforePaste As Integer,
                       textRangeIndexAfterPaste As Integer)
            _pastedShape = pastedShape
            _textRangeIndexBeforePaste = textRangeIndexBeforePaste
            _textRangeIndexAfterPaste = textRangeIndexAfterPaste
        End Sub

#End Region

        ''' <summary>
        ''' Undo the latest paste by deleting the pasted text from the shape
        ''' </summary>
        Public Sub UndoPaste() Implements IUndoPasteStrategy.UndoPaste
            Dim shapeTextRange = _pastedShape.TextFrame.TextRange
            DeleteUserPastedRun(shapeTextRange)
        End Sub

        ''' <summary>
        ''' Deletes the run which contains the text the user manually pasted
        ''' </summary>
        ''' <param name="textRange">The text range which contains the text pasted by the user</param>
        Private Sub DeleteUserPastedRun(textRange As Microsoft.Office.Interop.PowerPoint.TextRange)
            Dim runToDelete As Microsoft.Office.Interop.PowerPoint.TextRange
            ' Characters takes a start and a length. For example, before = 5 and after = 12
            ' deletes 7 characters starting at character 5. Equal indexes give a length of 0.
            runToDelete = textRange.Characters(_textRangeIndexBeforePaste, _textRangeIndexAfterPaste - _textRangeIndexBeforePaste)
            DeleteRunText(runToDelete)
        End Sub

        ''' <summary>
        ''' Deletes the run the user just pasted
        ''' </summary>
        ''' <param name="run"></param>
        Private Shared Sub DeleteRunText(run As Microsoft.Office.Interop.PowerPoint.TextRange)
            run.Text = ""
        End Sub
    End Class


    ''' <summary>
    ''' Clears the whole cell text, then restores the anchors, margins and orientation captured
    ''' before the paste.
    ''' </summary>
    Public Class UndoPastedTextInTableCell
        Implements IUndoPasteStrategy

        Private ReadOnly _textFrameInfo As TextFrameInfo

#Region "Constructor"

        ''' <summary>
        ''' Builds an UndoPastedTextInTableCell instance
        ''' </summary>
        ''' <param name="textFrameInfo">The TextFrameInfo instance which contains the informations of the text frame before CTRL + V was pressed </param>
        Public Sub New(textFrameInfo As TextFrameInfo)
            _textFrameInfo = textFrameInfo
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Deletes the pasted text even if several paragraphs were pasted
        ''' </summary>
        Public Sub UndoPaste() Implements IUndoPasteStrategy.UndoPaste

            ' Both steps act on the frame stored in the snapshot, not on the current selection.
            ' Text is cleared before the properties are restored.
            _textFrameInfo.TextFrame.TextRange.Text = String.Empty
            SetTextFrameProperties(_textFrameInfo.TextFrame)
        End Sub

        ''' <summary>
        ''' Resets the text frame properties to the default values (default values from the table)
        ''' </summary>
        ''' <param name="activeCellTextFrame">The text frame to reset</param>
        Private Sub SetTextFrameProperties(activeCellTextFrame As Microsoft.Office.Interop.PowerPoint.TextFrame)

            _textFrameInfo.CopyPropertiesTo(activeCellTextFrame)

        End Sub


#End Region

    End Class

    Public Class UndoPasteStrategyFactory
        Public Shared Function GetStrategy(importableExcelElement As IImportableExcelElement,
                                           selectionContextBeforePaste As ISelectionContextBeforePaste,
                                           selectionContextAfterPaste As ISelectionContextAfterPaste) _
                                           As IUndoPasteStrategy


            ' A table being edited takes precedence over every other check. An element type not
            ' listed below falls through to the image undo at the end.
            If UserPastedInTableInEditionMode(selectionContextBeforePaste) Then
                Select Case importableExcelElement.GetExcelElementType()
                    Case ExcelElementType.Range
                        ' Replacing of content is not supported
                        ' to avoid a crash after CTRL + Z.
                        ' As a consequence, the paste is not allowed
                        ' by LinkPastedRangeCommand.CanExecute
                        Throw New NotSupportedException
                    Case ExcelElementType.Cell
                        Return New UndoPastedTextInTableCell(selectionContextBeforePaste.SelectedCellTextFrame)

                    Case ExcelElementType.Chart
                        Return New UndoPastedImage(selectionContextAfterPaste.PastedShape)

                End Select

            ElseIf (importableExcelElement.GetExcelElementType = ExcelElementType.Cell) AndAlso
                selectionContextBeforePaste.SingleShapeSelected AndAlso
                Not DestinationShapeCannotContainText(selectionContextBeforePaste) Then

                ' In edition mode only the inserted characters are removed. Outside it, the whole
                ' text of the shape is cleared.
                If selectionContextBeforePaste.IsEditionMode Then
                    Return New UndoPastedText(selectionContextBeforePaste.DestinationShape,
                                              selectionContextBeforePaste.TextRangeIndex,
                                              selectionContextAfterPaste.TextRangeIndex)
                Else
                    Return New UndoWholeTextRangeText(selectionContextBeforePaste.DestinationShape)
                End If
            End If

            ' Reached when no earlier branch returns: non-cell elements, several shapes selected,
            ' or a destination that cannot hold text.
            Return New UndoPastedImage(selectionContextAfterPaste.PastedShape)

        End Function

        Private Shared Function DestinationShapeCannotContainText(selectionContextBeforePaste As ISelectionContextBeforePaste) As Boolean
            ' -1 marks a destination whose text range could not be read before the paste.
            Return selectionContextBeforePaste.TextRangeIndex = -1
        End Function

        Private Shared Function UserPastedInTableInEditionMode(
            selectionContextBeforePaste As ISelectionContextBeforePaste) As Boolean
            ' A missing snapshot counts as not being a table.
            Return selectionContextBeforePaste.IsEditionMode AndAlso
                   selectionContextBeforePaste.DestinationShapeSnapshot IsNot Nothing AndAlso
                   selectionContextBeforePaste.DestinationShapeSnapshot.HasTable
        End Function
    End Class
End Namespace
