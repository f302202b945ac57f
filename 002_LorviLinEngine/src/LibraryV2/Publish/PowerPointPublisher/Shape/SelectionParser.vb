Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language

Namespace LibraryV2.Publish.PowerPointPublisher.Shape
    ''' <summary>
    ''' The one shape that a stored shape is published from or replaced with: the first shape of
    ''' the current selection.
    ''' </summary>
    Friend NotInheritable Class SelectionParser

        Private Sub New()
        End Sub

        Public Shared Function GetSelectedShapeOrThrow() As MsPowerPoint.Shape
            Dim selection As Selection = Engine.PowerPoint.Application.ActiveWindow.Selection
            Select Case selection.Type
                Case PpSelectionType.ppSelectionShapes, PpSelectionType.ppSelectionText
                    Return selection.ShapeRange(1)
                Case Else
                    Throw New ImpossibleActionMessageException(Messages.PowerPoint.ShapeMustBeSelected)
            End Select
        End Function
    End Class
End Namespace
