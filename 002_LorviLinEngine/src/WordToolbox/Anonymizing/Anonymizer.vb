' Anonymizes a Word document by working on a saved copy, swapping pictures through the base-class
' picture replacer and overwriting text so every letter becomes "z" and every digit "9". Anonymize
' first gets the copy from CopyCreatorWord, then runs the shape pass and the text pass, saves the
' copy, and reports the outcome to the user through the inherited reporter.
Imports LorviLin.Engine.PowerpointToolbox.Anonymizing
Imports LorviLin.Engine.Tools

Namespace WordToolbox.Anonymizing

    Friend Class Anonymizer
        Inherits PowerpointToolbox.Anonymizing.Anonymizer

        Public Sub New(ByVal reporter As IReporter)
            MyBase.New(reporter)
        End Sub

        Public Sub Anonymize(ByVal doc As MsWord.Document)
            ' If the user cancels or no copy can be made, this returns Nothing and the method
            ' stops without touching the original.
            Dim docToAnonymize As MsWord.Document = CopyCreatorWord.SaveAndOpenCopy(doc)
            If docToAnonymize Is Nothing Then Return
            Dim reportSuccess As Boolean = AnonymizeDocument(docToAnonymize)
            ' The copy is saved even when anonymizing failed part-way, so whatever was already
            ' replaced is kept; the Boolean result only changes what is reported.
            docToAnonymize.Save()
            _reporter.ReportToUser(reportSuccess)
        End Sub

        Private Function AnonymizeDocument(ByVal doc As MsWord.Document) As Boolean
            Try
                ' Floating shapes and inline shapes each get their own overload, because they are
                ' different Word types.
                ToolsWord.LoopOnShapes(doc, Sub(sh) TryAnonymizeShape(sh),
                                      Sub(inlineSh) TryAnonymizeShape(inlineSh))
                AnonymizeTextInAllDocumentStories(doc)
                Return True
            Catch e As Exception
                ' Any exception from either pass is logged and turned into a False result instead
                ' of reaching the caller.
                Common.Logging.Log.Error($"{NameOf(AnonymizeDocument)} : {doc.Name} couldn't be anonymized", e, NameOf(AnonymizeDocument))
                Return False
            End Try
        End Function

        Private Sub TryAnonymizeShape(ByVal sh As MsWord.Shape)
            Try
                ' A failure on one picture is swallowed so the remaining shapes are still
                ' processed.
                If sh.Type = Microsoft.Office.Core.MsoShapeType.msoPicture Then _pictureReplacer.ReplaceWordPictureShape(sh)
            Catch
            End Try
        End Sub

        Public Sub TryAnonymizeShape(ByVal inlineSh As MsWord.InlineShape)
            Try
                If inlineSh.Type = MsWord.WdInlineShapeType.wdInlineShapePicture Then _pictureReplacer.ReplaceWordPictureInlineShape(inlineSh)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Words in header, footer, footnote, etc?
        ''' </summary>
        Private Shared Sub AnonymizeTextInAllDocumentStories(ByVal doc As MsWord.Document)
            ' A story such as a header or footer can be split into several linked ranges, and
            ' NextStoryRange walks each of them until it returns Nothing.
            For Each r As MsWord.Range In doc.StoryRanges
                While r IsNot Nothing
                    ReplaceCharacters(r)
                    ReplaceDigits(r)
                    r = r.NextStoryRange
                End While
            Next
        End Sub

        Private Shared Sub ReplaceCharacters(ByVal r As MsWord.Range)
            ' "^$" is Word's find code for any letter, so each letter becomes "z", for example
            ' "Anna" becomes "zzzz".
            UseWordReplaceEngine(r, "^$", "z")
        End Sub


        Private Shared Sub ReplaceDigits(ByVal r As MsWord.Range)
            ' "^#" is Word's find code for any digit, so "2024" becomes "9999".
            UseWordReplaceEngine(r, "^#", "9")
        End Sub

        Private Shared Sub UseWordReplaceEngine(ByVal r As MsWord.Range, ByVal textToReplace As String, ByVal replacement As String)
            With r.Find
                .ClearFormatting()
                .Text = textToReplace
                .MatchAllWordForms = False
                .Forward = True
                ' Wildcards stay off so the special codes are read as Word find codes, and
                ' wdFindContinue with replace-all covers the whole range rather than stopping at
                ' its end.
                .Wrap = MsWord.WdFindWrap.wdFindContinue
                .MatchSoundsLike = False
                .MatchFuzzy = False
                .MatchWildcards = False

                .Replacement.Text = replacement
                .Execute(Replace:=MsWord.WdReplace.wdReplaceAll)
            End With
        End Sub
    End Class
End Namespace
