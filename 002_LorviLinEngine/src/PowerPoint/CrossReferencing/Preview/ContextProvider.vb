' Supplies the text around the current selection for a cross-reference preview. It returns Nothing
' unless SelectionValidator reports the selection as Valid. Offsets are worked out against the
' whole text of the selection's container, and ContextFromTextProvider picks the span for the
' requested side. The span is returned as a TextRange taken from that container.
Imports Microsoft.Office.Interop.PowerPoint

Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion


Namespace PowerPoint.CrossReferencing.Preview
    Public Class ContextProvider
        Implements IContextProvider

        Private ReadOnly _application As Application

        Public Sub New(application As Application)
            _application = application
        End Sub

        Public Function GetContext(contextSide As ContextSide) As TextRange Implements IContextProvider.GetContext
            Dim activeWindow As DocumentWindow = _application.ActiveWindow
            Dim validity As SelectionValidity = New SelectionValidator(activeWindow.Selection).GetSelectionValidity()
            If validity <> SelectionValidity.Valid Then Return Nothing
            Return GetContext(activeWindow.Selection, contextSide)
        End Function

        Private Shared Function GetContext(selection As Selection, contextSide As ContextSide) As TextRange
            Dim wholeText As String = SelectionHelper.GetWholeText(selection)
            Dim selectionEndIndex As Integer = SelectionHelper.GetSelectionEndIndex(selection)
            ' The start is derived backwards from the end. For example, an end index of 12 and a
            ' selected length of 5 give a start of 7.
            Dim selectionStartIndex As Integer = selectionEndIndex - selection.TextRange.Length

            Dim contextStartAndLength As (start As Integer, length As Integer) =
                    New ContextFromTextProvider(wholeText, selectionStartIndex, selectionEndIndex, contextSide).GetContextStartIndexAndLength()
            ' Adds 1 to move to the 1-based Characters index; for example, a provider start of 0
            ' becomes character 1.
            Dim contextStartIndex As Integer = contextStartAndLength.start + 1
            Dim contextLength As Integer = contextStartAndLength.length

            Dim selectionRange As TextRange = SelectionHelper.GetWholeRange(selection)
            ' Characters is taken from the whole range, not the selection, so that the indices
            ' computed against wholeText line up with it.
            Return selectionRange.Characters(contextStartIndex, contextLength)
        End Function
    End Class
End Namespace
