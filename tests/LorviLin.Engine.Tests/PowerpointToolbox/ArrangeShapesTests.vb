Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports Xunit

Namespace PowerpointToolbox
    ''' <summary>
    ''' Arranging shapes (the Arrange pane's job) on the PowerPoint stand-in: the organizer's
    ''' proposals for the selected shapes in an area, and a proposal applied to the slide.
    ''' </summary>
    Public Class ArrangeShapesTests
        Private ReadOnly _presentation As Presentation = New Application().Presentations.Add()
        Private ReadOnly _slide As Slide

        Public Sub New()
            _slide = _presentation.Slides.AddSlide(1, _presentation.SlideMaster.CustomLayouts(1))
        End Sub

        Private Function AddScatteredShapes(positions As (Left As Single, Top As Single)()) As List(Of Shape)
            Return positions.Select(Function(p) _slide.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, p.Left, p.Top, 100, 60)).ToList()
        End Function

        <Fact>
        Public Sub TheOriginalLayoutComesFirstAndAGridProposalLinesTheShapesUpInTheArea()
            Dim shapes = AddScatteredShapes({(40.0F, 50.0F), (300.0F, 70.0F), (90.0F, 300.0F), (420.0F, 280.0F)})
            Dim area As New Container(20, 20, 680, 480)

            Dim solutions = New ShapeOrganizer().ComputeSolutions(shapes, area, ArrangeMarginModes.MarginsNone).ToList()

            Assert.True(solutions.Count > 1)
            Assert.Equal(SolutionType.Original, solutions.First().Type)
            Dim grid = solutions.First(Function(s) s.Type = SolutionType.RectangleBased)
            grid.Apply(False, ArrangeMarginModes.MarginsNone)

            Dim rows = shapes.GroupBy(Function(s) s.Top).ToList()
            Assert.Equal(grid.GetLineCount, rows.Count)
            Assert.All(shapes, Sub(s)
                                   Assert.InRange(s.Left, area.Left, area.Left + area.Width - s.Width)
                                   Assert.InRange(s.Top, area.Top, area.Top + area.Height - s.Height)
                               End Sub)
            Assert.Equal(area.Left, shapes.Min(Function(s) s.Left))
        End Sub

        <Fact>
        Public Sub SplittingPutsEachGroupOfShapesOnItsOwnCopyOfTheSlideAtTheFirstGroupsPlaces()
            Dim title = _slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 20, 5, 400, 30)
            title.TextFrame.TextRange.Text = "Title"
            Dim shapes = AddScatteredShapes({(40.0F, 100.0F), (300.0F, 120.0F), (90.0F, 300.0F), (420.0F, 280.0F)})
            Dim organizer = New DuplicateSlide.DuplicateSlideOrganizer(_slide, 2)

            Dim proposals = organizer.ComputeSolutions(shapes, New Container(20, 60, 680, 460), ArrangeMarginModes.MarginsNone).ToList()
            Assert.NotEmpty(proposals)
            proposals.First().Apply(False, ArrangeMarginModes.MarginsNone)

            Assert.Equal(2, _presentation.Slides.Count)
            Dim firstPlaces = _slide.Shapes.Cast(Of Shape)().Where(Function(s) s IsNot title).Select(Function(s) (s.Left, s.Top)).OrderBy(Function(p) p).ToList()
            Dim copy = _presentation.Slides(2)
            Assert.Equal(3, copy.Shapes.Count)
            Assert.Equal("Title", copy.Shapes(1).TextFrame.TextRange.Text)
            Assert.Equal(firstPlaces, copy.Shapes.Cast(Of Shape)().Skip(1).Select(Function(s) (s.Left, s.Top)).OrderBy(Function(p) p).ToList())
            Assert.Equal(3, _slide.Shapes.Count)
        End Sub

        <Fact>
        Public Sub NoShapesOrNoAreaGiveNoProposal()
            Dim shapes = AddScatteredShapes({(40.0F, 50.0F)})

            Assert.Empty(New ShapeOrganizer().ComputeSolutions(New List(Of Shape), New Container(0, 0, 720, 540), ArrangeMarginModes.MarginsNone))
            Assert.Empty(New ShapeOrganizer().ComputeSolutions(shapes, Nothing, ArrangeMarginModes.MarginsNone))
        End Sub

        <Fact>
        Public Sub FootersAndAgendaShapesAreNotArranged()
            Dim shapes = AddScatteredShapes({(40.0F, 50.0F), (300.0F, 70.0F)})
            shapes(1).Tags.Add("TOCSHAPE", "A")

            Dim kept = New Global.LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Algorithms.TocHeaderOrFooterDetector().RemoveHeadersAndFootersFromList(shapes)

            Assert.Equal({shapes(0)}, kept)
        End Sub

        <Fact>
        Public Sub AreasHoldingTheSelectionAreProposedSmallestFirstWithTheSlideLast()
            Dim frame = _slide.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 10, 10, 500, 400)
            Dim shapes = AddScatteredShapes({(40.0F, 50.0F), (300.0F, 70.0F)})

            Dim areas = Container.GetPotentialContainers(shapes, _slide, False, False)

            Assert.Equal(3, areas.Count)
            Assert.True(areas(0).IsSimilar(New Container(40, 50, 360, 80)))
            Assert.True(areas(1).IsSimilar(New Container(10, 10, 500, 400)))
            Assert.Equal(_presentation.PageSetup.SlideWidth, areas(2).Width)
        End Sub
    End Class
End Namespace
