Imports System.Drawing
Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
Imports LorviLin.Engine.PowerPoint.Helpers.OpenXml
Imports Xunit
Imports A = DocumentFormat.OpenXml.Drawing
Imports P = DocumentFormat.OpenXml.Presentation

Namespace PowerPoint
    ''' <summary>
    ''' The recolouring tool offers the colours a presentation uses: fills, outlines and text, a
    ''' theme colour read through the master's colour map and its luminance changes.
    ''' </summary>
    Public Class ConversionToolsTests
        Private Class FileRetriever
            Implements IOpenXmlRetriever
            Public Property Package As Byte()
            Public Function GetOpenXml(slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As Task(Of MemoryStream) Implements IOpenXmlRetriever.GetOpenXml
                Return Task.FromResult(New MemoryStream(Package))
            End Function
            Public Function GetOpenXml(slide As Microsoft.Office.Interop.PowerPoint.Slide) As MemoryStream Implements IOpenXmlRetriever.GetOpenXml
                Return New MemoryStream(Package)
            End Function
        End Class

        Private Shared Function Scheme(value As String) As A.SchemeColor
            Return New A.SchemeColor With {.Val = New DocumentFormat.OpenXml.EnumValue(Of A.SchemeColorValues)(CType([Enum].Parse(GetType(A.SchemeColorValues), value, True), A.SchemeColorValues))}
        End Function

        Private Shared Function Deck() As Byte()
            Using stream As New MemoryStream()
                Using document = PresentationDocument.Create(stream, DocumentFormat.OpenXml.PresentationDocumentType.Presentation)
                    Dim presentationPart = document.AddPresentationPart()
                    presentationPart.Presentation = New P.Presentation(New P.SlideIdList())
                    Dim themePart = presentationPart.AddNewPart(Of ThemePart)()
                    themePart.Theme = New A.Theme(New A.ThemeElements(New A.ColorScheme(
                        New A.Dark1Color(New A.RgbColorModelHex With {.Val = "000000"}), New A.Light1Color(New A.RgbColorModelHex With {.Val = "FFFFFF"}),
                        New A.Dark2Color(New A.RgbColorModelHex With {.Val = "44546A"}), New A.Light2Color(New A.RgbColorModelHex With {.Val = "E7E6E6"}),
                        New A.Accent1Color(New A.RgbColorModelHex With {.Val = "4472C4"}), New A.Accent2Color(New A.RgbColorModelHex With {.Val = "ED7D31"}),
                        New A.Accent3Color(New A.RgbColorModelHex With {.Val = "A5A5A5"}), New A.Accent4Color(New A.RgbColorModelHex With {.Val = "FFC000"}),
                        New A.Accent5Color(New A.RgbColorModelHex With {.Val = "5B9BD5"}), New A.Accent6Color(New A.RgbColorModelHex With {.Val = "70AD47"}),
                        New A.Hyperlink(New A.RgbColorModelHex With {.Val = "0563C1"}), New A.FollowedHyperlinkColor(New A.RgbColorModelHex With {.Val = "954F72"})) With {.Name = "Test"}))
                    Dim masterPart = presentationPart.AddNewPart(Of SlideMasterPart)()
                    masterPart.SlideMaster = New P.SlideMaster(New P.CommonSlideData(New P.ShapeTree()), New P.ColorMap With {
                        .Background1 = A.ColorSchemeIndexValues.Light1, .Text1 = A.ColorSchemeIndexValues.Dark1,
                        .Background2 = A.ColorSchemeIndexValues.Light2, .Text2 = A.ColorSchemeIndexValues.Dark2})
                    Dim layoutPart = masterPart.AddNewPart(Of SlideLayoutPart)()
                    layoutPart.SlideLayout = New P.SlideLayout(New P.CommonSlideData(New P.ShapeTree()))
                    layoutPart.AddPart(masterPart)
                    Dim slidePart = presentationPart.AddNewPart(Of SlidePart)()
                    slidePart.AddPart(layoutPart)
                    Dim darkerText = Scheme("Text1")
                    darkerText.Append(New A.LuminanceModulation With {.Val = 50000}, New A.LuminanceOffset With {.Val = 50000})
                    slidePart.Slide = New P.Slide(New P.CommonSlideData(New P.ShapeTree(
                        New P.Shape(New P.NonVisualShapeProperties(New P.NonVisualDrawingProperties With {.Id = 2UI, .Name = "Box"}, New P.NonVisualShapeDrawingProperties(), New P.ApplicationNonVisualDrawingProperties()),
                                    New P.ShapeProperties(New A.SolidFill(New A.RgbColorModelHex With {.Val = "FF0000"}), New A.Outline(New A.SolidFill(Scheme("Accent1")))),
                                    New P.TextBody(New A.BodyProperties(), New A.Paragraph(New A.Run(New A.RunProperties(New A.SolidFill(darkerText)), New A.Text("Hello"))))))))
                    presentationPart.Presentation.SlideIdList.Append(New P.SlideId With {.Id = 256UI, .RelationshipId = presentationPart.GetIdOfPart(slidePart)})
                End Using
                Return stream.ToArray()
            End Using
        End Function

        <Fact>
        Public Sub ThePresentationsFillOutlineAndTextColoursAreOfferedWithThemeColoursResolved()
            Dim presentation = New Microsoft.Office.Interop.PowerPoint.Application().Presentations.Add()
            Dim provider = New PresentationColorsProvider(presentation, New FileRetriever With {.Package = Deck()})

            Dim colors = provider.GetPresentationColorsAsync().Result

            Assert.Equal({Color.FromArgb(255, 0, 0).ToArgb()}, colors.FillColors.Select(Function(c) c.ToArgb()).ToArray())
            Assert.Equal({Color.FromArgb(&H44, &H72, &HC4).ToArgb()}, colors.OutlineColors.Select(Function(c) c.ToArgb()).ToArray())
            ' Text 1 is dark 1 (black) through the master's map; 50 % of its luminance plus 50 % gives mid grey.
            Dim text = colors.FontColors.Single()
            Assert.Equal(0.5, text.GetBrightness(), 2)
            Assert.Empty(colors.CustomColors)
        End Sub
    End Class
End Namespace
