' Hides or shows the agenda storage layouts in the slide master by covering each layout with a
' grey rectangle tagged under HideTocTagKey. Hiding walks every custom layout of each design
' returned by TocDesigns. For each layout it either reuses a tagged rectangle, moving it to the
' top-left and resizing it to the layout, or adds a new one. In both cases it then brings the
' rectangle to the front. Showing deletes the tagged shapes from the layouts returned by
' GetTocLayouts.
Imports Microsoft.Office.Core
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.Helper
    Public Class AgendaMasterVisibilityUpdater
        Private Const RectangleShape As MsoAutoShapeType = MsoAutoShapeType.msoShapeRectangle
        Private Shared ReadOnly RectangleColor As Integer = RGB(189, 189, 189)
        Public Shared ReadOnly HideTocTagKey As String = "HideTOC".ToUpperInvariant()

        Public Shared Sub HideAgendaStorageLayouts(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            Dim designs As List(Of Microsoft.Office.Interop.PowerPoint.Design) = presentation.TocDesigns()
            For Each design As Microsoft.Office.Interop.PowerPoint.Design In designs
                Dim customLayouts As Microsoft.Office.Interop.PowerPoint.CustomLayouts = design.SlideMaster.CustomLayouts
                For Each customLayout As Microsoft.Office.Interop.PowerPoint.CustomLayout In customLayouts
                    Dim shapes As Microsoft.Office.Interop.PowerPoint.Shapes = customLayout.Shapes
                    CreateTocHidingShape(customLayout, shapes)
                Next
            Next
        End Sub

        Public Shared Sub ShowAgendaStorageLayouts(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            Dim tocLayouts = presentation.GetTocLayouts()

            ' Gathering the shapes into a list before deleting them keeps the deletes out of the
            ' enumeration of each layout's Shapes collection.
            Dim shapes As List(Of Microsoft.Office.Interop.PowerPoint.Shape) = tocLayouts _
                .ToList() _
                .SelectMany(Function(l) l.Shapes.ToList().Where(Function(s) TagKeys.ShapesTags.IsFoundOnShape(s, "HideTOC"))) _
                .ToList()

            shapes.ForEach(Sub(s) s.Delete())
        End Sub

        Private Shared Sub CreateTocHidingShape(customLayout As Microsoft.Office.Interop.PowerPoint.CustomLayout, shapes As Microsoft.Office.Interop.PowerPoint.Shapes)
            ' Only the first tagged shape found is reused; any further tagged shapes on the same
            ' layout are left as they are.
            Dim hidingShape = shapes.ToList().FirstOrDefault(AddressOf IsTocHidingShape)

            If hidingShape IsNot Nothing Then
                MoveAndResize(customLayout, hidingShape)
            Else
                hidingShape = CreateHideTocShape(customLayout, shapes)
            End If

            ' Done in both branches so that the rectangle also covers shapes added to the layout
            ' after it was created.
            hidingShape.ZOrder(MsoZOrderCmd.msoBringToFront)
        End Sub

        Friend Shared Function IsTocHidingShape(shape As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
            Dim tagValue As String = shape.Tags(HideTocTagKey)
            ' Visual Basic compares Nothing and an empty string as equal here, so only a non-empty
            ' tag value marks a hiding shape.
            Return tagValue <> Nothing
        End Function

        Private Shared Sub MoveAndResize(layout As Microsoft.Office.Interop.PowerPoint.CustomLayout, shape As Microsoft.Office.Interop.PowerPoint.Shape)
            shape.Move(0, 0)
            shape.Width = layout.Width
            shape.Height = layout.Height
        End Sub

        Private Shared Function CreateHideTocShape(layout As Microsoft.Office.Interop.PowerPoint.CustomLayout, shapes As Microsoft.Office.Interop.PowerPoint.Shapes) As Microsoft.Office.Interop.PowerPoint.Shape
            ' Covers the whole layout from the top-left corner; fill and outline share one grey,
            ' so no border stands out.
            Dim hidingShape = shapes.AddShape(RectangleShape, 0, 0, layout.Width, layout.Height)

            hidingShape.Fill.ForeColor.RGB = RectangleColor
            hidingShape.Line.ForeColor.RGB = RectangleColor
            hidingShape.Tags.Add(HideTocTagKey, "true")
            Return hidingShape
        End Function

    End Class
End Namespace
