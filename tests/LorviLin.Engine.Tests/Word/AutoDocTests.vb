Imports System.Xml.Linq
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.WordToolbox.Template
Imports Xunit
Imports MsWord = Microsoft.Office.Interop.Word

Namespace Word
    ''' <summary>
    ''' An AutoDoc made again from its template: a new document from the template file, holding the
    ''' template's text and its fill-in options; a document made from no template has no fill-in panel.
    ''' </summary>
    Public Class AutoDocTests
        <Fact>
        Public Sub TheNewDocumentHoldsTheTemplatesTextAndOptions()
            Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, IO.Path.GetRandomFileName()))
            Try
                Dim application As New MsWord.Application()
                Dim template = application.Documents.Add()
                template.Content.Text = "Dear client," & vbCr
                template.SaveAs2(IO.Path.Combine(folder.FullName, "Letter.dotx"))
                Dim optionSet As New AutoFillOptionSet()
                optionSet.LoadDocument(template)
                optionSet.AddOption("Greeting", template.Range(0, 4), AutoFillOptionType.Text)
                optionSet.TemplatePath = template.FullName
                optionSet.SaveTo(template)
                template.Close()
                Load(New WordAddIn.ThisAddIn(application), "Microsoft.Word.Document")

                Assert.True(Engine.Word.RegenerateAutodocFromTemplate(Nothing, optionSet, openDocumentOnContinue:=False))

                Dim document = application.ActiveDocument
                Assert.Equal("Greeting client," & vbCr, document.Content.Text)
                Dim loaded As AutoFillOptionSet = Nothing
                Assert.True(AutoFillOptionSet.TryLoad(document, loaded))
                Assert.Equal({"Greeting"}, loaded.AutoFillOptions.Select(Function(o) o.Name))
                Assert.Equal(optionSet.TemplatePath, loaded.TemplatePath)
            Finally
                folder.Delete(True)
            End Try
        End Sub

        <Fact>
        Public Sub ADocumentWithoutOptionsOpensNoFillInPanel()
            Dim application As New MsWord.Application()
            application.Documents.Add().Content.Text = "Plain text" & vbCr
            Load(New WordAddIn.ThisAddIn(application), "Microsoft.Word.Document")

            Assert.False(Engine.Word.OpenAndLoadAutoFillPanel(Nothing))
        End Sub
    End Class
End Namespace
