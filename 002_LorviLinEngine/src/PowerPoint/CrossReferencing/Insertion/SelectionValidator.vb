' Classifies the current PowerPoint selection for cross-reference insertion. It returns the first
' failing SelectionValidity in a fixed order: text presence, then existing hyperlink, then view
' type. Text presence needs either a text cursor or exactly one selected shape, plus a TextRange
' whose Text can be read. The public checks inspect the selection type directly and can be called
' on their own.
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core


Namespace PowerPoint.CrossReferencing.Insertion
    Public Class SelectionValidator
        Private ReadOnly _selection As Selection


        Public Sub New(selection As Selection)
            _selection = selection
        End Sub


        Public Function GetSelectionValidity() As SelectionValidity
            ' NoText is tested first because the later hyperlink check reads _selection.TextRange.
            ' For example, two selected shapes return NoText without the text ever being touched.
            If Not (IsCursorInTextBox() OrElse IsOneShapeSelected()) OrElse Not HasText() Then Return SelectionValidity.NoText
            If IsSelectionWithinAHyperlink() Then Return SelectionValidity.WithinHyperlink
            If Not IsCurrentViewValid() Then Return SelectionValidity.InvalidView
            Return SelectionValidity.Valid
        End Function


        Private Function IsCurrentViewValid() As Boolean
            Dim activePane As Pane = _selection.Application.ActiveWindow.ActivePane
            Dim viewType As PpViewType = activePane.ViewType
            ' Only Normal and Slide views pass; any other view type of the active pane gives
            ' InvalidView.
            Return viewType = PpViewType.ppViewNormal OrElse viewType = PpViewType.ppViewSlide
        End Function


        Public Function IsCursorInTextBox() As Boolean
            Return _selection.Type = PpSelectionType.ppSelectionText
        End Function


        Public Function IsOneShapeSelected() As Boolean
            Return _selection.Type = PpSelectionType.ppSelectionShapes AndAlso _selection.ShapeRange.Count = 1
        End Function


        Public Function IsSelectionAPlaceholder() As Boolean
            ' Inspects only the first shape of the range and does not require exactly one shape to
            ' be selected.
            Return _selection.Type = PpSelectionType.ppSelectionShapes AndAlso
                   _selection.ShapeRange(1).Type = MsoShapeType.msoPlaceholder
        End Function


        Private Function IsSelectionWithinAHyperlink() As Boolean
            Dim actionSetting As ActionSetting = _selection.TextRange.ActionSettings(PpMouseActivation.ppMouseClick)
            ' The click ActionSetting's Run value decides this check, and only a Nothing value
            ' lets the selection pass.
            Return Not actionSetting.Run Is Nothing
        End Function


        Private Function HasText() As Boolean
            Try
                ' Reading Text is the probe, and the value itself is discarded. Any exception from
                ' that COM read means there is no usable text.
                Dim actualText As String = _selection.TextRange.Text
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
    End Class
End Namespace
