Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' PowerPoint jobs run from the add-in's start, at the engine members their ribbon controls
    ''' call: sort table rows (J33), change slide layout (J18), change proofing language (J29),
    ''' toggle font (J40) and apply the master's format (J35).
    ''' </summary>
    <Collection("Add-in")>
    Public Class SlideAndShapeJobsTests
        Private ReadOnly _application As New Application()
        Private ReadOnly _presentation As Presentation = _application.Presentations.Add()
        Private ReadOnly _slide As Slide = _presentation.Slides.AddSlide(1, _presentation.SlideMaster.CustomLayouts(2))

        Private Function AddTextBox(text As String) As Shape
            Dim box = _slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 10, 10, 200, 40)
            box.TextFrame.TextRange.Text = text
            Return box
        End Function

        <Fact>
        Public Sub SortTableSortsTheRowsUnderTheHeaderAndASecondSortReversesThem()
            Dim table = _slide.Shapes.AddTable(4, 2)
            Dim names = {"Name", "Charlie", "alpha", "Bravo"}
            For row = 1 To 4
                table.Table.Cell(row, 1).Shape.TextFrame.TextRange.Text = names(row - 1)
                table.Table.Cell(row, 2).Shape.TextFrame.TextRange.Text = CStr(row)
            Next
            table.Select()
            LoadAddIn(_application)
            Dim column = Function(index As Integer) Enumerable.Range(1, 4).Select(Function(row) table.Table.Cell(row, index).Shape.TextFrame.TextRange.Text).ToArray()

            Engine.PowerPoint.TryToSortTable()
            Assert.Equal({"Name", "alpha", "Bravo", "Charlie"}, column(1))
            Assert.Equal({"1", "3", "4", "2"}, column(2))

            Engine.PowerPoint.TryToSortTable()
            Assert.Equal({"Name", "Charlie", "Bravo", "alpha"}, column(1))
        End Sub

        <Fact>
        Public Sub ChangeSlideLayoutGivesTheSelectedSlideAnotherLayout()
            Dim layout = _slide.CustomLayout
            _slide.Select()
            LoadAddIn(_application)

            Engine.PowerPoint.TryChangeSlideLayout()

            Assert.NotSame(layout, _slide.CustomLayout)
        End Sub

        <Fact>
        Public Sub ChangeLanguageSetsTheProofingLanguageOfTheSelectedShape()
            Dim box = AddTextBox("Bonjour")
            box.Select()
            LoadAddIn(_application)

            Assert.True(Engine.PowerPoint.TryChangeLanguage(MsoLanguageID.msoLanguageIDFrench))

            Assert.Equal(MsoLanguageID.msoLanguageIDFrench, box.TextFrame.TextRange.LanguageID)
        End Sub

        <Fact>
        Public Sub ToggleFontSwitchesTheSelectedTextBetweenTheThemesTwoFonts()
            ' The theme's fonts must be installed: two of this machine's fonts.
            Dim fonts = New Drawing.Text.InstalledFontCollection().Families.Take(2).Select(Function(family) family.Name).ToArray()
            _presentation.SlideMaster.Theme.ThemeFontScheme.MajorFont(MsoFontLanguageIndex.msoThemeLatin).Name = fonts(0)
            _presentation.SlideMaster.Theme.ThemeFontScheme.MinorFont(MsoFontLanguageIndex.msoThemeLatin).Name = fonts(1)
            Dim box = AddTextBox("Text")
            box.TextFrame.TextRange.Font.Name = fonts(1)
            box.Select()
            LoadAddIn(_application)

            Engine.PowerPoint.ToggleFont()
            Assert.Equal(fonts(0), box.TextFrame.TextRange.Font.Name)

            Engine.PowerPoint.ToggleFont()
            Assert.Equal(fonts(1), box.TextFrame.TextRange.Font.Name)
        End Sub

        <Fact>
        Public Sub ApplyMasterFormatGivesTheSelectedShapesTheFormatOfTheMastersBodyPlaceholder()
            Dim body = _presentation.SlideMaster.Shapes.AddPlaceholder(PpPlaceholderType.ppPlaceholderBody, 40, 120, 880, 400)
            body.Fill.ForeColor.RGB = &H336699
            body.Line.Weight = 3
            Dim box = _slide.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 10, 10, 100, 50)
            box.Select()
            LoadAddIn(_application)

            Engine.PowerPoint.TryApplyMasterFormat()

            Assert.Equal((&H336699, 3.0F), (box.Fill.ForeColor.RGB, box.Line.Weight))
        End Sub
    End Class
End Namespace
