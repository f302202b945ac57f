' Moves selected slide shapes onto the current slide's custom layout, where they show on every
' slide using that layout but cannot be selected on the slide, and moves them back again.
' FreezeSelectedShapes copies each eligible shape to the layout, deletes the original and tags the
' copy. UnfreezeShapes finds layout shapes carrying that same tag, copies them back to the slide,
' strips the tag and deletes the layout copy. The tag string must match in both methods.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Ninject.Infrastructure.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.TagKeys
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Studio.FreezeShapes
Public Class FreezeShapes
    Private Const UnsupportedShapeType As Integer = 138

    Public Shared Sub FreezeSelectedShapes()

        Dim window = Engine.PowerPoint.Application.ActiveWindow()
        Dim selection As Selection = window.Selection

        If selection.Type = PpSelectionType.ppSelectionNone Then
            Return
        End If

        Dim selectionShapeRange As ShapeRange = selection.ShapeRange

        Dim currentSlide = CType(Engine.PowerPoint.Application.ActiveWindow.View.Slide, Slide)
        Dim layoutShapes As Shapes = currentSlide.CustomLayout.Shapes
        Dim missingShapes As New List(Of String)
        For Each shape As Shape In selectionShapeRange

            ' Shapes reporting msoShapeNotPrimitive are not moved; their names are collected and
            ' logged once after the loop.
            If shape.AutoShapeType <> MsoAutoShapeType.msoShapeNotPrimitive Then
                Dim newShapes As ShapeRange = PptShapeExtensions.CopyPasteFunctionToShapes(shape, layoutShapes)
                shape.Delete()
                newShapes.Tags.Add("LORVILIN_STUDIO_FROZEN_SHAPE", "LORVILIN_STUDIO_FROZEN_SHAPE")
            Else
                missingShapes.Add(shape.Name)
            End If
        Next

        If missingShapes.Count < 1 Then
            Return
        End If

        Log.Info($"Could not freeze the following shape(s): {String.Join(", ", missingShapes)}")
    End Sub

    Public Shared Sub UnfreezeShapes()
        Dim window = Engine.PowerPoint.Application.ActiveWindow()
        Dim currentSlide As Slide = CType(window.View.Slide, Slide)
        Dim currentSlideLayout As CustomLayout = currentSlide.CustomLayout
        Dim slideShapes As Shapes = currentSlide.Shapes
        ' The layout's shapes are put in a list before filtering, so deleting layout shapes inside
        ' Map does not disturb the collection being walked.
        Dim freezedShapes = currentSlideLayout.Shapes.ToList().Where(
            Function(s) ShapesTags.IsFoundOnShape(s, "LORVILIN_STUDIO_FROZEN_SHAPE")
        )

        freezedShapes.Map(
            Sub(shape)
                Dim newShapes = PptShapeExtensions.CopyPasteFunctionToShapes(shape, slideShapes)

                newShapes.Tags.Delete("LORVILIN_STUDIO_FROZEN_SHAPE")
                shape.Delete()
            End Sub
        )
    End Sub

End Class
End Namespace
