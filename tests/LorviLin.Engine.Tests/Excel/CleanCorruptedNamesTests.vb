Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports LorviLin.Common
Imports LorviLin.Engine.Excel.Modeling.Clean
Imports LorviLin.Engine.Excel.Modeling.Clean.Action
Imports Xunit
Imports CleanActionMessages = LorviLin.Common.Language.UiMessages.ExcelMessages.ModelingMessages.CleanMessages.CleanActionMessages

Namespace Excel
    ''' <summary>
    ''' Clean deletes the workbook's names whose reference is broken, in the saved file, and counts
    ''' what it deleted; the other names stay.
    ''' </summary>
    Public Class CleanCorruptedNamesTests
        Private Shared Function NewWorkbookFile(names As IDictionary(Of String, String)) As String
            Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), $"lorvilin-clean-{Guid.NewGuid():N}")
            Directory.CreateDirectory(folder)
            Dim path = IO.Path.Combine(folder, "Model.xlsx")
            Dim content As New MemoryStream()
            Using document = SpreadsheetDocument.Create(content, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
                Dim workbookPart = document.AddWorkbookPart()
                workbookPart.Workbook = New Workbook()
                Dim sheetPart = workbookPart.AddNewPart(Of WorksheetPart)()
                sheetPart.Worksheet = New Worksheet(New SheetData())
                workbookPart.Workbook.AppendChild(New Sheets(New Sheet() With {.Id = workbookPart.GetIdOfPart(sheetPart), .SheetId = 1UI, .Name = "Data"}))
                Dim definedNames = New DefinedNames()
                For Each entry In names
                    definedNames.AppendChild(New DefinedName(entry.Value) With {.Name = entry.Key})
                Next
                workbookPart.Workbook.AppendChild(definedNames)
            End Using
            System.IO.File.WriteAllBytes(path, content.ToArray())
            Return path
        End Function

        Private Shared Function NamesIn(path As String) As List(Of String)
            Using document = SpreadsheetDocument.Open(path, False)
                Return document.WorkbookPart.Workbook.DefinedNames.Cast(Of DefinedName)().Select(Function(name) name.Name.Value).ToList()
            End Using
        End Function

        <Fact>
        Public Sub NamesWithABrokenReferenceAreDeletedFromTheSavedWorkbook()
            Dim path = NewWorkbookFile(New Dictionary(Of String, String) From {
                {"Revenue", "Data!$A$1"}, {"Lost", "#REF!"}, {"HalfLost", "Data!$A$1+#REF!"}, {"Missing", "#N/A"}})
            Try
                Dim action As New DeleteCorruptedNamesCleanAction(New CleanActionMessages(Constants.Wording.EnglishLanguage),
                                                                  cleanInvalidNames:=True, cleanFullyInvalidNames:=False,
                                                                  cleanUnavailableNames:=False, cleanFactSetNames:=False, cleanCapitalIQNames:=False)
                Using wrapper As New SpreadsheetDocumentCleanWrapper(path)
                    Dim report = action.Clean(wrapper)
                    Assert.Equal(2L, report.Success)
                    Assert.Equal(0L, report.Failed)
                End Using

                Assert.Equal({"Revenue", "Missing"}, NamesIn(path))
            Finally
                Directory.Delete(IO.Path.GetDirectoryName(path), True)
            End Try
        End Sub

        <Fact>
        Public Sub OnlyANameThatIsWhollyBrokenGoesWhenPartlyBrokenOnesAreKept()
            Dim path = NewWorkbookFile(New Dictionary(Of String, String) From {{"Lost", "#REF!"}, {"HalfLost", "Data!$A$1+#REF!"}})
            Try
                Dim action As New DeleteCorruptedNamesCleanAction(New CleanActionMessages(Constants.Wording.EnglishLanguage),
                                                                  cleanInvalidNames:=False, cleanFullyInvalidNames:=True,
                                                                  cleanUnavailableNames:=False, cleanFactSetNames:=False, cleanCapitalIQNames:=False)
                Using wrapper As New SpreadsheetDocumentCleanWrapper(path)
                    action.Clean(wrapper)
                End Using

                Assert.Equal({"HalfLost"}, NamesIn(path))
            Finally
                Directory.Delete(IO.Path.GetDirectoryName(path), True)
            End Try
        End Sub
    End Class
End Namespace
