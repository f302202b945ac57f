Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces

Namespace PowerPoint.CrossReferencing.Insertion
    ''' <summary>
    ''' Inserts a cross-reference into a selection, once it has a target and a text to show.
    ''' </summary>
    Public Class Inserter
        Public Sub InsertInto(selection As ISelection, crossReference As IInsertableCrossReference)
            If crossReference.ReferenceableSlide Is Nothing OrElse crossReference.Format Is Nothing Then Throw New InvalidSelectionException()
            If crossReference.Format.Type = CrossReferenceFormatType.Custom AndAlso String.IsNullOrWhiteSpace(crossReference.Format.CustomFormula) Then
                Throw New EmptyCustomFormatException()
            End If
            selection.AddCrossReference(crossReference)
        End Sub
    End Class
End Namespace
