Imports System.Reflection
Imports System.Xml.Linq
Imports LorviLin.Engine.OfficeAddin
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Xunit
Imports MsExcel = Microsoft.Office.Interop.Excel
Imports MsPowerPoint = Microsoft.Office.Interop.PowerPoint
Imports MsWord = Microsoft.Office.Interop.Word

Namespace Start
    ''' <summary>
    ''' The add-in loaded in a stand-in Office as VSTO loads it: its ribbon object, the ribbon XML,
    ''' startup and the ribbon's onLoad. The stand-in licence library refuses every licence, so the
    ''' ribbon stays deactivated; the jobs are tried behind that check, at the engine members the
    ''' controls call.
    ''' </summary>
    <Collection("Add-in")>
    Public Class AddInStartTests
        Private Shared Function LoadHost(host As String) As (Ribbon As IRibbonExtensibility, Xml As XDocument)
            Select Case host
                Case "PowerPoint"
                    Return Load(New PowerPointAddIn.ThisAddIn(New MsPowerPoint.Application()), "Microsoft.PowerPoint.Presentation")
                Case "Excel"
                    Return Load(New ExcelAddIn.ThisAddIn(New MsExcel.Application()), "Microsoft.Excel.Workbook")
                Case Else
                    Return Load(New WordAddIn.ThisAddIn(New MsWord.Application()), "Microsoft.Word.Document")
            End Select
        End Function

        <Theory>
        <InlineData("PowerPoint", "SpreadWidthButton")>
        <InlineData("Excel", "LockWorkbookButton")>
        <InlineData("Word", "NumberToWordsButton")>
        Public Sub EveryControlOfTheRibbonHandedToOfficeNamesACallbackTheRibbonHas(host As String, jobControl As String)
            Dim loaded = LoadHost(host)

            Dim callbacks = loaded.Xml.Descendants().SelectMany(Function(element) element.Attributes()) _
                .Where(Function(attribute) attribute.Name.LocalName.StartsWith("on") OrElse attribute.Name.LocalName.StartsWith("get") OrElse attribute.Name.LocalName = "loadImage") _
                .Select(Function(attribute) attribute.Value).Distinct().ToList()
            Dim missing = callbacks.Where(Function(name) loaded.Ribbon.GetType().GetMethod(name, BindingFlags.Public Or BindingFlags.Instance) Is Nothing).ToList()

            Assert.Empty(missing)
            Assert.Contains(loaded.Xml.Descendants(), Function(element) element.Attribute("id")?.Value = jobControl)
            Assert.Contains(loaded.Xml.Descendants(), Function(element) element.Attribute("id")?.Value = "DevFeaturesGroup")
        End Sub

        <Theory>
        <InlineData("PowerPoint", "SpreadWidthButton")>
        <InlineData("Excel", "LockWorkbookButton")>
        <InlineData("Word", "NumberToWordsButton")>
        Public Sub AControlPressedWithoutALicenceIsRefused(host As String, control As String)
            Dim loaded = LoadHost(host)
            Dim engineStarts = 0
            AddHandler Engine.Instance.EngineStarted, Sub() engineStarts += 1

            Dim onAction = loaded.Xml.Descendants().First(Function(element) element.Attribute("id")?.Value = control).Attribute("onAction").Value
            loaded.Ribbon.GetType().GetMethod(onAction).Invoke(loaded.Ribbon, {New PressedRibbonControl(control)})

            Assert.Equal(0, engineStarts)
            Dim visible = Function(id As String) CBool(loaded.Ribbon.GetType().GetMethod(loaded.Xml.Descendants().First(Function(element) element.Attribute("id")?.Value = id).Attribute("getVisible").Value).Invoke(loaded.Ribbon, {New PressedRibbonControl(id)}))
            Assert.True(visible("LicenseGroup"))
            Assert.False(visible(loaded.Xml.Descendants().First(Function(element) element.Attribute("id")?.Value = control).Parent.Attribute("id").Value))
        End Sub

        <Fact>
        Public Sub ClosingTheLastVisiblePresentationClosesTheHiddenOnesAndTheAddInsPanes()
            Dim application As New MsPowerPoint.Application()
            Dim visible = application.Presentations.Add()
            application.Presentations.Add(MsoTriState.msoFalse)
            Dim addIn As New PowerPointAddIn.ThisAddIn(application)
            Load(addIn, "Microsoft.PowerPoint.Presentation")
            addIn.CustomTaskPanes.Add(Nothing, "LorviLin") ' a pane without its control: WinForms controls are not disposed from a test thread here

            visible.Close()

            Assert.Equal(0, application.Presentations.Count)
            Assert.Equal(0, addIn.CustomTaskPanes.Count)
        End Sub

        ''' <summary>Job: the search bar (Ctrl+Space) offers the features the add-in binds, PowerPoint's Library (Logos Finder) among them.</summary>
        <Fact>
        Public Sub TheSearchBarOffersTheLibrarysLogosFinderInPowerPoint()
            Load(New PowerPointAddIn.ThisAddIn(New MsPowerPoint.Application()), "Microsoft.PowerPoint.Presentation")

            Dim features = Ninject.ResolutionExtensions.GetAll(Of SearchBar.ISearchFeature)(Global.LorviLin.Engine.Tools.NinjectHelpers.NinjectKernel.Kernel).Select(Function(feature) feature.SearchFeatureProperties).ToList()

            Assert.Contains(features, Function(feature) feature.Name = "Logos Finder" AndAlso feature.QuickAccessKey = "LOG")
        End Sub

        <Fact>
        Public Sub SpreadWidthGivesTheSelectedShapesTheFirstOnesWidth()
            Dim application As New MsPowerPoint.Application()
            Dim slide = application.Presentations.Add().Slides.Add(1, MsPowerPoint.PpSlideLayout.ppLayoutBlank)
            For Each width In {100, 150, 200}
                slide.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, width * 2, 100, width, 80)
            Next
            slide.Shapes.Range().Select()
            Load(New PowerPointAddIn.ThisAddIn(application), "Microsoft.PowerPoint.Presentation")

            Engine.PowerPoint.TrySpreadWidth()

            Assert.All(slide.Shapes.Cast(Of MsPowerPoint.Shape)(), Sub(shape) Assert.Equal(100.0F, shape.Width))
        End Sub

        <Fact>
        Public Sub LockWorkbookProtectsTheWorkbookAndItsSheets()
            Dim application As New MsExcel.Application()
            Dim workbook = application.Workbooks.Add()
            Load(New ExcelAddIn.ThisAddIn(application), "Microsoft.Excel.Workbook")

            Engine.Excel.LockWorkbook()

            Assert.True(workbook.ProtectStructure)
            Assert.All(workbook.Worksheets.Cast(Of MsExcel.Worksheet)(), Sub(sheet) Assert.True(sheet.ProtectContents))
        End Sub

        <Fact>
        Public Sub NumberToWordsWritesTheSelectedAmountInWords()
            Dim application As New MsWord.Application()
            Dim document = application.Documents.Add()
            document.Content.Text = "1.01"
            document.Content.Select()
            Load(New WordAddIn.ThisAddIn(application), "Microsoft.Word.Document")
            Config.LocalSettings.UserSettings.Instance.NumberToWordsCurrency = Global.LorviLin.Engine.Word.NumberToWords.Currency.CurrencyType.Dollar
            Config.LocalSettings.UserSettings.Instance.NumberToWordsLanguage = Global.LorviLin.Engine.Word.NumberToWords.Language.LanguageChoice.English

            Engine.Word.TryTransformNumberToWords()

            Assert.Equal("1.01 (one dollar and one cent)", document.Content.Text)
        End Sub
    End Class
End Namespace
