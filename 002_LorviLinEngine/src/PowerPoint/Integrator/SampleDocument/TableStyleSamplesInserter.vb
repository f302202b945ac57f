' Appends slides that show every table style from the table style service, six per slide. Insert
' works out how many slides are needed. Each slide gets a title, up to six tables in two columns
' of three, and the shared check and comment info boxes. GetTableIndexInPage maps a page and
' column to the range of style indices that column shows, and the column number also sets the left
' offset.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.ShapeInserter
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Integrator.SampleDocument

    Public Class TableStyleSamplesInserter

        ''' <summary>
        ''' The split into two columns of three is also built into GetTableIndexInPage's literals 3
        ''' and 2, so these constants and that formula have to agree.
        ''' </summary>
        Private Const NumberOfTablesPerSlide As Integer = 6
        Private Const NumberOfColumns As Integer = 2
        Private Const LeftColumnPosition As Integer = 40
        ''' <summary>
        ''' Multiplied by the column index and added to LeftColumnPosition, so the second column
        ''' starts at 40 + 250 = 290.
        ''' </summary>
        Private Const RightColumnPosition As Integer = 250
        Private Const SpacingBetweenTables As Integer = 150

        Private ReadOnly Property PresentationSlides As Slides
        Private ReadOnly _tableStyleService As ITableStyleService
        Private ReadOnly Property TitleOnlyLayout As CustomLayout

        Public Sub New(presentationSlides As Slides, tableStyleService As ITableStyleService, titleOnlyLayout As CustomLayout)
            _PresentationSlides = presentationSlides
            _tableStyleService = tableStyleService
            _TitleOnlyLayout = titleOnlyLayout
        End Sub

        Public Sub Insert()
            Dim tableStyles As List(Of TableStyle) = _tableStyleService.GetTableStyles().ToList()

            ' The division is done in Double before Ceiling; 13 styles give Ceiling(13 / 6) = 3
            ' slides, and zero styles add no slide.
            Dim numberOfTableSlides As Integer = CType(Math.Ceiling(tableStyles.Count / NumberOfTablesPerSlide), Integer)
            For pageNumber As Integer = 0 To numberOfTableSlides - 1
                InsertSampleSlide(tableStyles, pageNumber)
            Next

        End Sub

        Private Sub InsertSampleSlide(tableStyles As List(Of TableStyle), pageNumber As Integer)
            ' Each table slide is appended after all existing slides.
            Dim slideIndex As Integer = PresentationSlides.Count + 1
            Dim tableSlide As Slide = PresentationSlides.AddSlide(slideIndex, TitleOnlyLayout)
            tableSlide.SetTitle(Messages.Instance.SampleDocumentPPT.TablesFormatting, PpParagraphAlignment.ppAlignLeft)
            InsertTablesFromStyles(tableSlide, tableStyles, pageNumber)

            Dim bottomYCoordinate = SampleDocumentCreator.CreateCheckInfoTextBox(tableSlide, Messages.Instance.SampleDocumentPPT.TablesFormattingSlideCheckInfo, 0)
            SampleDocumentCreator.CreateCommentInfoTextBox(tableSlide, bottomYCoordinate + 10)
        End Sub

        Private Shared Sub InsertTablesFromStyles(tableSlide As Slide, tableStyles As List(Of TableStyle), pageNumber As Integer)
            For columnIndex As Integer = 0 To NumberOfColumns - 1
                InsertTablesColumn(pageNumber, tableSlide, tableStyles, columnIndex)
            Next
        End Sub

        Private Shared Sub InsertTablesColumn(pageNumber As Integer, tableSlide As Slide, tableStyles As List(Of TableStyle), columnIndex As Integer)
            ' Each column starts 100 points down and moves 150 further per table, giving tops of
            ' 100, 250 and 400.
            Dim topPosition As Integer = 100
            Dim firstIndexInColumn = GetTableIndexInPage(columnIndex, pageNumber, True)
            Dim lastIndexInColumn = GetTableIndexInPage(columnIndex, pageNumber, False)

            ' Page 1, column 1 covers indices 9 to 11; with 10 styles only index 9 is placed, and
            ' the loop returns at 10.
            For tableIndex As Integer = firstIndexInColumn To lastIndexInColumn
                If tableIndex >= tableStyles.Count Then
                    Return
                End If

                Dim tableShape As Shape = TableInserter.InsertSampleElementIn(tableSlide)

                ' A Nothing result skips the rest of this column, but the other column is still
                ' attempted.
                If tableShape Is Nothing Then
                    Return
                End If

                tableStyles(tableIndex).ApplyTo(tableShape)
                tableShape.Top = topPosition
                tableShape.Left = LeftColumnPosition + (columnIndex * RightColumnPosition)
                topPosition += SpacingBetweenTables
            Next
        End Sub

        Private Shared Function GetTableIndexInPage(column As Integer, pageNumber As Integer, isFirst As Boolean) As Integer
            ' The first index is 3 * column + 6 * page and the last is two more; page 0 gives 0 to
            ' 2 for column 0 and 3 to 5 for column 1.
            Return (If(isFirst, 0, 2) + (3 * column)) + (pageNumber * NumberOfTablesPerSlide)
        End Function
    End Class
End Namespace
