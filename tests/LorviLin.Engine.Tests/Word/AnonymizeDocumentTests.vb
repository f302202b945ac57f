Imports System.Xml.Linq
Imports LorviLin.Engine.OfficeAddin
Imports Xunit
Imports MsWord = Microsoft.Office.Interop.Word

Namespace Word
    ''' <summary>
    ''' Anonymizing a saved document writes an anonymized copy beside it, opens it and leaves the
    ''' original as it was: every letter a z, every digit a 9.
    ''' </summary>
    Public Class AnonymizeDocumentTests
        <Fact>
        Public Sub TheCopyBesideTheDocumentHasItsLettersAndDigitsHidden()
            Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, IO.Path.GetRandomFileName()))
            Try
                Dim application As New MsWord.Application()
                Dim original = application.Documents.Add()
                original.Content.Text = "Q3 Sales: 2024" & vbCr
                original.SaveAs2(IO.Path.Combine(folder.FullName, "Report.docx"))
                Load(New WordAddIn.ThisAddIn(application), "Microsoft.Word.Document")

                Engine.Word.AnonymizeDocument()

                Dim copy = application.ActiveDocument
                Assert.NotSame(original, copy)
                Assert.Equal("z9 zzzzz: 9999" & vbCr, copy.Content.Text)
                Assert.Equal("Q3 Sales: 2024" & vbCr, original.Content.Text)
                Dim reopened = application.Documents.Open(copy.FullName)
                Assert.Equal("z9 zzzzz: 9999" & vbCr, reopened.Content.Text)
                Assert.Equal(folder.FullName, copy.Path)
            Finally
                folder.Delete(True)
            End Try
        End Sub
    End Class
End Namespace
