Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.CrossReferencing.Common.Wrappers
    ''' <summary>
    ''' The PowerPoint selection as the place where a cross-reference goes: the selected text, or
    ''' the end of the text of the one selected shape.
    ''' </summary>
    Public Class SelectionWrapper
        Implements ISelection

        Private ReadOnly _selection As Selection

        Public Sub New(selection As Selection)
            _selection = selection
        End Sub

        Public Sub AddCrossReference(insertableCrossReference As IInsertableCrossReference) Implements ISelection.AddCrossReference
            Select Case New SelectionValidator(_selection).GetSelectionValidity()
                Case SelectionValidity.WithinHyperlink
                    Throw New SelectionWithinHyperlinkException()
                Case SelectionValidity.NoText, SelectionValidity.InvalidView
                    Throw New InvalidSelectionException()
            End Select
            Dim target As TextRange
            If _selection.Type = PpSelectionType.ppSelectionText Then
                target = _selection.TextRange
            Else
                Dim shapeText = _selection.ShapeRange(1).TextFrame.TextRange
                target = shapeText.Characters(shapeText.Length + 1, 0)
            End If
            HyperlinkCreator.Create(target, insertableCrossReference, HyperlinkCreationMode.Create).Select()
        End Sub
    End Class
End Namespace
