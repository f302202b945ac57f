Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Helpers.OperationsOnMastersAndLayouts.CopySteps
''' <summary>
''' Copies the shapes that are not placeholders from the source layout onto the destination layout,
''' those of the source's master first (behind) when the source layout shows its master's
''' graphics, each at its own place.
''' </summary>
Public Class CopyNonPlaceholderShapesFromLayoutAndMaster
    Implements IStep

    Private ReadOnly _sourceLayout As CustomLayout
    Private ReadOnly _destinationLayout As CustomLayout

    Public Sub New(sourceLayout As CustomLayout, destinationLayout As CustomLayout)
        _sourceLayout = sourceLayout
        _destinationLayout = destinationLayout
    End Sub

    Public Sub Execute() Implements IStep.Execute
        If _sourceLayout.DisplayMasterShapes = MsoTriState.msoTrue Then
            CopyShapes(_sourceLayout.Design.SlideMaster.Shapes)
        End If
        CopyShapes(_sourceLayout.Shapes)
    End Sub

    Private Sub CopyShapes(shapes As Shapes)
        For Each shape In shapes.Cast(Of Shape)().Where(Function(s) s.Type <> MsoShapeType.msoPlaceholder).ToList()
            shape.Copy()
            Dim copy = _destinationLayout.Shapes.Paste()(1)
            copy.Left = shape.Left
            copy.Top = shape.Top
        Next
    End Sub
End Class
End Namespace
