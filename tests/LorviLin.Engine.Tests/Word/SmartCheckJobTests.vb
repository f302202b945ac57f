Imports System.Xml.Linq
Imports LorviLin.Common.Language
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.WordToolbox.SmartCheck
Imports LorviLin.Engine.WordToolbox.SmartCheck.UI
Imports LorviLin.Engine.WordToolbox.SmartCheck.Warnings
Imports Xunit
Imports MsWord = Microsoft.Office.Interop.Word

Namespace Word
    ''' <summary>
    ''' SmartCheck's fixes as its pane asks them: the add-in loaded in a stand-in Word, the fix asked
    ''' of the Word engine on a warning of the pane's controller over the active document. (The
    ''' analysis itself fills the pane's tree, whose nodes are WPF-typed and don't load here.)
    ''' </summary>
    Public Class SmartCheckJobTests
        Private Shared Function LoadWord(text As String) As MsWord.Document
            Dim application As New MsWord.Application()
            Dim document = application.Documents.Add()
            document.Content.Text = text
            Load(New WordAddIn.ThisAddIn(application), "Microsoft.Word.Document")
            Options.Instance.PlaceholderChecker = False
            Return document
        End Function

        <Fact>
        Public Sub AWarningFixedAloneLeavesTheOthers()
            Dim document = LoadWord("Hello  world ,again")
            Dim warnings = New SmartCheckController(New WordContentProvider(document)).FindWarnings()
            Dim doubleSpace = warnings.First(Function(w) TypeOf w Is TextWarningBase AndAlso w.Name = Messages.Instance.SmartCheck.WarningName.DoubleSpace)

            Engine.Word.TryToFixWarning(doubleSpace, doubleSpace.FixParameter)

            Assert.Equal(CheckResult.NoError, doubleSpace.Status)
            Assert.Equal("Hello world ,again", document.Content.Text.TrimEnd(ChrW(13)))
        End Sub
    End Class
End Namespace
