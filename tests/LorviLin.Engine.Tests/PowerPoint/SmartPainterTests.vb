Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ShapeManipulation
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter.Highlight
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter.Navigation
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' The smart painter (J39) with the add-in started: its pane's view model, built as the pane
    ''' builds it but for its WPF highlighter, takes the selected shape as reference and paints the next selection with the
    ''' options ticked in the pane (the pane itself is WPF).
    ''' </summary>
    <Collection("Add-in")>
    Public Class SmartPainterTests
        ''' <summary>The pane's highlighter draws on a WPF window: none here.</summary>
        Private Class NoHighlighter
            Implements IShapeHighlighter
            Public Sub StartHighlighting(shape As Shape) Implements IShapeHighlighter.StartHighlighting
            End Sub
            Public Sub StopHighlighting() Implements IShapeHighlighter.StopHighlighting
            End Sub
        End Class

        <Fact>
        Public Sub TheNextSelectionTakesTheReferencesSizeAlignmentAndFormatting()
            Dim application As New Application()
            Dim slide = application.Presentations.Add().Slides.Add(1, PpSlideLayout.ppLayoutBlank)
            Dim reference = slide.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 20, 30, 100, 50)
            reference.Fill.ForeColor.RGB = &HFF
            Dim target = slide.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 300, 200, 40, 40)
            LoadAddIn(application)
            Dim viewModel As New SmartPainterPaneViewModel(application, New Global.LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter.SmartPainter(), New PowerPointNavigator(application), New NoHighlighter())
            reference.Select()
            viewModel.TrySetReferenceShape(application.ActiveWindow.Selection)
            viewModel.ApplyWidth = True
            viewModel.ApplyHeight = True
            viewModel.HorizontalAlignment = HorizontalAlignment.Left
            viewModel.ApplyAllFormatting = True

            target.Select()
            viewModel.ApplyToSelection(application.ActiveWindow.Selection)

            Assert.Equal((100.0F, 50.0F, 20.0F, 200.0F), (target.Width, target.Height, target.Left, target.Top))
            Assert.Equal(&HFF, target.Fill.ForeColor.RGB)
        End Sub
    End Class
End Namespace
