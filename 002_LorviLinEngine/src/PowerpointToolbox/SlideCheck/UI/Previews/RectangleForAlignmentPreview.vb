Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

Namespace PowerpointToolbox.SlideCheck.UI.Previews
    ''' <summary>
    ''' The outline of one shape in the alignment preview: dashed for a shape the fix moves, lightly
    ''' filled for the reference shape.
    ''' </summary>
    Public Class RectangleForAlignmentPreview
        Inherits Grid

        Public Sub New(stroke As Brush, dashed As Boolean, filled As Boolean, strokeThickness As Integer)
            Dim outline As New Rectangle() With {.Stroke = stroke, .StrokeThickness = strokeThickness}
            If dashed Then outline.StrokeDashArray = New DoubleCollection({4.0, 2.0})
            If filled Then
                Dim fill = stroke.Clone()
                fill.Opacity = 0.2
                outline.Fill = fill
            End If
            Children.Add(outline)
        End Sub
    End Class
End Namespace
