Imports System.Xml.Linq
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.OfficeAddin
Imports Xunit
Imports MsWord = Microsoft.Office.Interop.Word

Namespace Word
    ''' <summary>
    ''' Word's start, with its document open, switches the text links' highlighting on the first
    ''' time only: a user who turned it off keeps it off at the next starts.
    ''' </summary>
    Public Class TextLinkHighlightTests
        Private Shared Function StartWord() As MsWord.Document
            Dim application As New MsWord.Application()
            Dim document = application.Documents.Add()
            Load(New WordAddIn.ThisAddIn(application), "Microsoft.Word.Document")
            Return document
        End Function

        <Fact>
        Public Sub TheFirstStartHighlightsTheTextLinksAndTheNextOnesLeaveThemAsTheUserSetThem()
            SystemState.Instance.HighlightTextLinksInWordHasBeenForced = False

            Dim first = StartWord()
            Assert.Equal(MsWord.WdFieldShading.wdFieldShadingAlways, first.ActiveWindow.View.FieldShading)
            Assert.True(SystemState.Instance.HighlightTextLinksInWordHasBeenForced)

            Dim next_ = StartWord()
            Assert.Equal(MsWord.WdFieldShading.wdFieldShadingWhenSelected, next_.ActiveWindow.View.FieldShading)
        End Sub
    End Class
End Namespace
