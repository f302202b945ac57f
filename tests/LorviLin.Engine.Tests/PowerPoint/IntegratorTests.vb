Imports System.IO
Imports System.IO.Packaging
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.Integrator.ShowTags.ViewModels
Imports LorviLin.Engine.PowerPoint.Integrator.ThemeFileSelector
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' Integrator tools: a theme copied into every Office document of a folder; the tags around the
    ''' selection, their values shown readable.
    ''' </summary>
    Public Class IntegratorTests
        <Fact>
        Public Sub AThemeGoesIntoEveryOfficeDocumentOfTheFolderAndTheReportSaysWhich()
            Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Path.Combine(folder, "sub"))
            Dim deck = Path.Combine(folder, "sub", "deck.pptx")
            Using package = System.IO.Packaging.Package.Open(deck, FileMode.Create)
                Dim part = package.CreatePart(New Uri("/ppt/theme/theme1.xml", UriKind.Relative), OpenXmlTheme.ThemeContentType)
                Using writer As New StreamWriter(part.GetStream())
                    writer.Write("<old/>")
                End Using
            End Using
            File.WriteAllText(Path.Combine(folder, "notes.txt"), "not a document")
            Dim theme = Path.Combine(folder, "theme.xml")
            File.WriteAllText(theme, "<a:theme name=""New""/>")

            Dim report = OpenXmlTheme.ReplaceThemeInAllOfficeDocuments(folder, theme)

            Assert.Contains("deck.pptx: 1 theme(s) replaced", report)
            Assert.DoesNotContain("notes.txt", report)
            Using package = System.IO.Packaging.Package.Open(deck, FileMode.Open, FileAccess.Read)
                Using reader As New StreamReader(package.GetPart(New Uri("/ppt/theme/theme1.xml", UriKind.Relative)).GetStream())
                    Assert.Equal("<a:theme name=""New""/>", reader.ReadToEnd())
                End Using
            End Using
            Directory.Delete(folder, True)
        End Sub

        <Fact>
        Public Sub TheTagsOfThePresentationSlideAndSelectedShapeAreListedByElement()
            Dim presentation = New Application().Presentations.Add()
            Dim slide = presentation.Slides.AddSlide(1, presentation.SlideMaster.CustomLayouts(1))
            Dim shape = slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 0, 0, 100, 20)
            shape.Name = "Box"
            shape.Tags.Add("KIND", "{""a"":1}")
            shape.Select()

            Dim tags = TagsRetriever.GetTagsForSelection(presentation.Application, presentation.Application.ActiveWindow.Selection)

            Assert.Equal({$"Presentation {presentation.Name}", "Slide 1", "Shape Box"}, tags.Keys.ToArray())
            Assert.Equal("{""a"":1}", tags("Shape Box")("KIND"))
        End Sub

        <Fact>
        Public Sub JsonAndXmlTagValuesAreIndentedAndOtherValuesKept()
            Assert.Equal("{" & Environment.NewLine & "  ""a"": 1" & Environment.NewLine & "}", StringBeautifierFactory.Build("{""a"":1}").Beautify())
            Assert.Equal("<r>" & Environment.NewLine & "  <c />" & Environment.NewLine & "</r>", StringBeautifierFactory.Build("<r><c/></r>").Beautify())
            Assert.Equal("{not json", StringBeautifierFactory.Build("{not json").Beautify())
            Assert.Equal("plain", StringBeautifierFactory.Build("plain").Beautify())
        End Sub
    End Class
End Namespace
