' Appends a title-only slide titled with the default shapes message and adds its check-info and
' comment boxes. It then draws a text box, a rectangle with text, a straight line and a caption
' text box. All four drawn items are centred horizontally on the slide and stacked from top to
' bottom. The work is synchronous and an already completed task is returned.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddDefaultShapesSlide
    Implements ISampleDocumentOperation

    Private ReadOnly _titleOnlyLayout As CustomLayout

    Public Sub New(ByVal titleOnlyLayout As CustomLayout)
        _titleOnlyLayout = titleOnlyLayout
    End Sub

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher,
                                 ByVal newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync

        Dim shapesSlides As Slides = newPresentation.Slides
        Dim defaultShapesSlide As Slide = shapesSlides.AddSlide(shapesSlides.Count + 1, _titleOnlyLayout)
        defaultShapesSlide.SetTitle(Messages.Instance.SampleDocumentPPT.DefaultShapes, PpParagraphAlignment.ppAlignLeft)

        Dim nextY As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(defaultShapesSlide,
                                                                            Messages.Instance.SampleDocumentPPT.DefaultShapesSlideCheckInfo, 0)
        SampleDocumentCreator.CreateCommentInfoTextBox(defaultShapesSlide, nextY + 10)

        ' The shapes are drawn after the info boxes, so they come later in the slide's shape
        ' order.
        CreateDefaultShapes(newPresentation, defaultShapesSlide)

        Return TaskExtensions2.CompletedTask
    End Function

    Private Shared Sub CreateDefaultShapes(ByVal newPresentation As Presentation,
                                           ByVal shapeSlide As Slide)

        ' Each 300-wide item starts at middle_x - 150, which centres it. On a slide 960 wide,
        ' middle_x is 480 and the items span 330 to 630.
        Dim middle_x As Single = newPresentation.PageSetup.SlideWidth / 2

        'Add normal text box
        Dim newtextBox As Shape = shapeSlide.Shapes.AddTextbox(
            MsoTextOrientation.msoTextOrientationHorizontal, middle_x - 150, 128, 300, 80)
        With newtextBox.TextFrame
            With .TextRange
                .Text = Messages.Instance.SampleDocumentPPT.DefaultTextBoxText
            End With
        End With

        'Add normal shape
        Dim newShape As Shape = shapeSlide.Shapes.AddShape(
            MsoAutoShapeType.msoShapeRectangle, middle_x - 150, 240, 300, 80)
        With newShape.TextFrame
            With .TextRange
                .Text = Messages.Instance.SampleDocumentPPT.DefaultShapeText
            End With
        End With

        'Add a simple straight line
        shapeSlide.Shapes.AddLine(middle_x - 90, 390, middle_x + 90, 340)

        ' The line rises from (middle_x - 90, 390) to (middle_x + 90, 340). It sits between the
        ' rectangle, which ends at 320, and this caption box, which starts at 400.
        Dim newtextBox2 As Shape = shapeSlide.Shapes.AddTextbox(
            MsoTextOrientation.msoTextOrientationHorizontal, middle_x - 150, 400, 300, 80)
        With newtextBox2.TextFrame
            With .TextRange
                .Text = Messages.Instance.SampleDocumentPPT.DefaultLineText
            End With
        End With

    End Sub
End Class
End Namespace
