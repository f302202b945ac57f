Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Helpers.OperationsOnMastersAndLayouts.EditionSteps
''' <summary>
''' Writes into each empty agenda shape of the layout the description of what the agenda puts
''' there, so that the layout being edited shows what each shape is for.
''' </summary>
Public Class FillTocShapesWithMeaningfulDescription
    Implements IStep

    Private Const DescriptionTag As String = "TOCTEMPLATESHAPEDESCRIPTION"

    Private ReadOnly _layout As CustomLayout

    Public Sub New(layout As CustomLayout)
        _layout = layout
    End Sub

    Public Sub Execute() Implements IStep.Execute
        For Each shape As Shape In _layout.Shapes
            Dim description = shape.Tags(DescriptionTag)
            If String.IsNullOrEmpty(description) OrElse shape.HasTextFrame <> MsoTriState.msoTrue Then Continue For
            If shape.TextFrame.HasText = MsoTriState.msoTrue Then Continue For
            shape.TextFrame.TextRange.Text = description
        Next
    End Sub
End Class
End Namespace
