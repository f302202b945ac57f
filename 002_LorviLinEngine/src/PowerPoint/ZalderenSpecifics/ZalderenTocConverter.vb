Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Style.Colors
Imports LorviLin.Engine.PowerPoint.Radar.Shapes
Imports LorviLin.Engine.PowerPoint.Table
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.ZalderenSpecifics
''' <summary>
''' Converts toc dividers from ZALDEREN to LorviLin format
''' </summary>
Friend Class ZalderenTocConverter


    ''' <summary>
    ''' Slides are deleted and inserted in this presentation while the converter runs.
    ''' </summary>
    Private ReadOnly _destinationPresentation As Microsoft.Office.Interop.PowerPoint.Presentation
    Private ReadOnly _status As IStatusDisplay

    ''' <summary>
    ''' Tags read from the old ZALDEREN slides and shapes. Their names must match what the old format
    ''' wrote, or no slide is detected.
    ''' </summary>
    Private Const AgendaTagName = "AGENDANAME"
    Private Const AgendaTagType = "AGENDATYPE"
    Private Const AgendaTagShape = "AG"

    ''' <summary>
    ''' Color of the background used intil zalderen v6.9.5 for the current section
    ''' </summary>
    Private Shared ReadOnly OldTocCurrentSectionCellColorBeforeMigration As Integer = LorviLin.Common.Style.Colors.ColorConverter.HexaToColorOle("#E4E2E2")
    ''' <summary>
    ''' Color of the background used for the current section by the converter since v6.9.5
    ''' </summary>
    Private Shared ReadOnly OldTocCurrentSectionCellColorAfterMigration As Integer = LorviLin.Common.Style.Colors.ColorConverter.HexaToColorOle("#E2E0E8")


    Public Sub New(destinationPresentation As Presentation, status As IStatusDisplay)
        _destinationPresentation = destinationPresentation
        _status = status
    End Sub

    ''' <summary>
    ''' Converts toc dividers from ZALDEREN to LorviLin format
    ''' </summary>
    Public Sub ConvertToc()
        ' This takes a snapshot of the slides first, because replacing a divider deletes one slide
        ' and inserts another. Looping over the live collection would shift or skip slides.
        ' SlideIndex in the status text can change as earlier slides are replaced.
        Dim slides = _destinationPresentation.Slides.ToList()
        For Each slide In slides
            _status.Details = String.Format("Converting Table of Contents: slide {0} / {1}",
                    slide.SlideIndex, slides.Count)
            ' Only slides tagged AGENDATYPE are candidates. TryReplaceTocDivider also requires
            ' AGENDANAME.
            If slide.Tags.HasTag(AgendaTagType) Then
                TryReplaceTocDivider(slide)
            Else
            End If
        Next
        _status.Details = "Converting Table of Contents: Refresh presentation"
        ' The toc is refreshed once, after every divider has been replaced, rather than once per
        ' slide.
        Dim tocController = TocControllerProvider.GetActiveController(Nothing)
        tocController.RefreshToc(False, False, False, False)
    End Sub

    ''' <summary>
    ''' Replaces a slide by a toc divider (done for old toc dividers that included the tag AGENDANAME)
    ''' </summary>
    ''' <param name="slide"></param>
    Private Sub TryReplaceTocDivider(slide As Slide)
        ' Each slide's failure is logged and swallowed, so one broken divider does not stop the
        ' others from converting.
        Try
            If Not slide.Tags.HasTag(AgendaTagName) Then
                Return
            End If
            ' The replacement goes through the active toc controller, so the destination
            ' presentation is activated first.
            _destinationPresentation.TryActivate(0)
            ReplaceSlide(slide)
        Catch exception As Exception
            Log.Error(String.Format("Error while replacing slide {0} by toc divider", slide.SlideIndex), exception)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces a slide by a new section / subSection slide
    ''' </summary>
    ''' <param name="slide"></param>
    Private Shared Sub ReplaceSlide(slide As Slide)
        Dim sectionInformation = ExtractSectionInformation(slide)
        If Not sectionInformation.HasValue Then
            Return
        End If
        Dim name = sectionInformation.Value.Item1
        Dim agendaLevel = sectionInformation.Value.Item2
        ' Level 1 becomes a section. Any other level becomes a subsection. The level is the last
        ' cell's column minus one, so a two-cell row gives 1.
        If agendaLevel = 1 Then
            ReplaceSectionSlide(slide, name)
        Else
            ReplaceSubSectionSlide(slide, name, agendaLevel)
        End If
    End Sub

    ''' <summary>
    ''' Replaces a slide by a new subsection slide
    ''' </summary>
    ''' <param name="slide">Slide to replace</param>
    ''' <param name="name">Name of the subsection</param>
    ''' <param name="agendaLevel">real agenda level of the subsection needed to preserve the link between subsection and keyword slides</param>
    Private Shared Sub ReplaceSubSectionSlide(slide As Slide, name As String, agendaLevel As Integer)
        ' The index is read before the new divider is inserted. The old slide is deleted only
        ' after the insert, so it survives if the insert throws.
        Dim currentSlideIndex = slide.SlideIndex
        ' The controller expects the level one lower. Agenda level 2, from a three-cell row, is
        ' inserted as 1.
        Dim expectedLevel = agendaLevel - 1
        Dim ctrl = TocControllerProvider.GetActiveController(Nothing)
        ctrl.InsertSubSectionSlide(currentSlideIndex, name, expectedLevel, False)
        slide.Delete()
    End Sub

    ''' <summary>
    ''' Replaces a slide by a new section slide
    ''' </summary>
    ''' <param name="slide">Slide to replace</param>
    ''' <param name="name">Name of the section</param>
    Private Shared Sub ReplaceSectionSlide(slide As Slide, name As String)
        Dim currentSlideIndex = slide.SlideIndex
        Dim ctrl = TocControllerProvider.GetActiveController(Nothing)
        ctrl.InsertSectionSlide(currentSlideIndex, name, True, False, False)
        slide.Delete()
    End Sub

    ''' <summary>
    ''' In ZALDEREN, toc could have been displayed, but it doesn't work anymore. So removing all of them to avoid mistakes
    ''' </summary>
    ''' <param name="sourcePresentation"></param>
    ''' <param name="status"></param>
    Public Shared Sub CleanOldReminderShapes(sourcePresentation As Presentation, status As IStatusDisplay)
        Dim slides = sourcePresentation.Slides.ToList()
        For Each slide In slides
            ' Toc divider slides are left alone here. ConvertToc replaces them later.
            If slide.Tags.HasTag(AgendaTagType) Then
            Else
                status.Details = String.Format("Removing reminders (slide {0}/{1})", slide.SlideIndex, slides.Count)

                CleanOldReminderShape(slide)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Extracts tag / taglevel from AG table of slide
    ''' </summary>
    ''' <param name="slide"></param>
    ''' <returns>Tuple containing tagName and TagLevel or nothing if the slide should not be converted to a new section / new sub section slide. 
    ''' This should only happen if there is no cell in the agenda table that has been tagged with the background color of a section that existed before the ZALDEREN migration</returns>
    Private Shared Function ExtractSectionInformation(slide As Slide) As (String, Integer, String)?
        ' A slide without a tagged agenda table is not converted and stays as it is.
        Dim agendaTable = GetAgendaTableShape(slide)
        If agendaTable Is Nothing Then
            Return Nothing
        End If
        Dim table = agendaTable.Table
        ' Rows are scanned from the bottom, and only the last cell of each row is checked. The
        ' first flagged row found wins. Its cell count gives the level, and the cell before it
        ' gives the third item.
        For i = table.Rows.Count To 1 Step -1
            Dim row = table.Rows(i)
            Dim agendaLevel = row.Cells.Count
            Dim currentCell = row.Cells(agendaLevel)
            If Not ContainsSectionInformation(currentCell) Then
                Continue For
            End If
            Dim oldTag = currentCell.Text()
            Dim practicalLevel = agendaLevel - 1
            Dim oldTagLevel = row.Cells(practicalLevel).Text()
            Return (oldTag, practicalLevel, oldTagLevel)
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Retrieves the shape containing the table of contents
    ''' </summary>
    ''' <param name="slide"></param>
    ''' <returns></returns>
    Private Shared Function GetAgendaTableShape(slide As Slide) As Shape
        Dim shapes = slide.ShapeList
        ' Only the first table whose AG tag is exactly "True" is used. Other tagged values are
        ' ignored.
        Return shapes.FirstOrDefault(Function(s) s.IsTable AndAlso s.Tags.HasTag(AgendaTagShape) AndAlso s.Tags(AgendaTagShape) = "True")
    End Function

    ''' <summary>
    ''' Checks if this cell is flagged as containing the section information
    ''' </summary>
    ''' <param name="cell"></param>
    ''' <returns></returns>
    Private Shared Function ContainsSectionInformation(cell As Cell) As Boolean
        Dim fillFormat = cell.Shape.Fill
        ' The cell must be fully opaque, with a tolerance of 0.00001. Either of the two highlight
        ' colours counts, so decks converted before and after the colour change are both
        ' recognised.
        Return fillFormat.Transparency.AlmostEquals(0, 0.00001F) AndAlso
               (fillFormat.ForeColor.RGB = OldTocCurrentSectionCellColorBeforeMigration OrElse
                fillFormat.ForeColor.RGB = OldTocCurrentSectionCellColorAfterMigration)
    End Function

    ''' <summary>
    ''' Cleans a slide from ZALDEREN reminder shape
    ''' </summary>
    ''' <param name="slide"></param>
    Private Shared Sub CleanOldReminderShape(slide As Slide)
        Dim shapes = slide.ShapeList
        ' At most one reminder is removed per slide: the first shape that matches.
        Dim shape = shapes.FirstOrDefault(AddressOf HasReminderShapeExpectedPosition)
        If shape Is Nothing Then
            Return
        End If
        shape.Delete()
    End Sub

    ''' <summary>
    ''' Check if the shape is a reminder shape by using the expected coordinates in unzoomed global.
    ''' </summary>
    ''' <param name="shape"></param>
    ''' <returns></returns>
    Private Shared Function HasReminderShapeExpectedPosition(shape As Shape) As Boolean
        ' A reminder must have text and be a placeholder or a text box. Other shapes at the same
        ' spot are kept.
        If String.IsNullOrEmpty(shape.Text()) OrElse
           (shape.Type <> MsoShapeType.msoPlaceholder AndAlso shape.Type <> MsoShapeType.msoTextBox) Then
            Return False
        End If
        ' Top and Height must both match within 1 unit. For example, a Top of 20.5 matches
        ' 20.13449.
        If Not AlmostEqual(shape.Top, 20.13449F) OrElse Not AlmostEqual(shape.Height, 30.12504F) Then
            Return False
        End If
        ' Two left positions are accepted.
        Return AlmostEqual(shape.Left, 54.31969F) OrElse AlmostEqual(shape.Left, 134.1348F)
    End Function

    ''' <summary>
    ''' Checks if the difference between 2 float is smaller than 1 px 
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <returns></returns>
    Private Shared Function AlmostEqual(a As Single, b As Single) As Boolean
        ' The comparison is strict, so a difference of exactly 1 does not match.
        Return Math.Abs(a - b) < 1
    End Function

End Class
End Namespace
