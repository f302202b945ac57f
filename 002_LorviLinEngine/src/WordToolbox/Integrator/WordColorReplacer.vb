' Replaces one color with another across Word documents, either the active document or every Word
' file found in a folder. For each document it edits the styles that are in use, then each story
' range: floating and inline shapes, table cell borders, and text whose font, underline or
' font-border color matches. The actual color tests and property writes go through the inherited
' Replacer, ColorToReplace and NewColor. Most steps swallow their own exceptions so one
' unsupported property does not stop the rest.
Imports LorviLin.Common
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Integrator
Imports LorviLin.Engine.Tools.UI

Namespace WordToolbox.Integrator

    Friend Class WordColorReplacer
        Inherits ColorReplacer
        Protected Overrides Sub ReplaceColorsInActiveDocument()
            ReplaceColorInDocument(Engine.Word.Application.ActiveDocument)
        End Sub

        Protected Overrides Sub ReplaceColorsInFolder(ByVal folderPath As String)
            ' These counters start at zero and feed the summary message, so a file counts as
            ' failed whether it failed on open, on replace or on save.
            Dim successCount As Integer
            Dim errorCount As Integer
            For Each fi As System.IO.FileInfo In ListAllOfficeDocuments(folderPath, OfficeAppType.Word)
                Dim doc As MsWord.Document = Nothing
                Try
                    ' Files are opened hidden and writable so they can be edited and saved without
                    ' showing each one to the user.
                    doc = Engine.Word.Application.Documents.Open(fi.FullName,
                                                                ReadOnly:=False,
                                                                Visible:=False)
                    ReplaceColorInDocument(doc)
                    ' SaveAs with no file name saves over the file it was opened from, and it is
                    ' kept out of Word's recent-files list.
                    DirectCast(doc, MsWord._Document).SaveAs(AddToRecentFiles:=False)
                    successCount += 1
                Catch
                    errorCount += 1
                Finally
                    Try
                        ' This has its own Try because doc is still Nothing when Open failed, and
                        ' a failed Close must not hide the result of the main block.
                        DirectCast(doc, MsWord._Document).Close()
                    Catch
                    End Try
                End Try
            Next

            UserDialog.ShowMsgBox("Successfully edited " & successCount & " files. " & errorCount & " failed.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleSuccess)
        End Sub

        Private Sub ReplaceColorInDocument(ByVal doc As MsWord.Document)
            Dim waitForm As WaitForm = WaitForm.GetInstance(True, True)
            waitForm.SetTitle("Replacing colors in: " & doc.Name)
            waitForm.ShowM(500)
#Disable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
            Try
                ' Only styles marked as in use are edited, so the many unused built-in styles are
                ' left alone.
                For Each s As MsWord.Style In doc.Styles
                    If s.InUse = True Then
                        ReplaceInStyle(s)
                    End If
                Next

                For Each rng As MsWord.Range In doc.StoryRanges
                    ReplaceInShapesAndTables(rng)
                    ReplaceInText(rng)
                Next
            Finally
                ' The wait form is closed in Finally so it does not stay on screen when a
                ' replacement throws.
                waitForm.Terminate()
            End Try
#Enable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
        End Sub

        Private Sub ReplaceInStyle(ByVal s As MsWord.Style)
            ' Borders and font are guarded separately, so a style whose borders cannot be read
            ' still gets its font color replaced.
            Try
                ReplaceInBorders(s.Borders)
            Catch
            End Try

            Try
                ReplaceInFont(s.Font)
            Catch
            End Try
        End Sub

        Private Sub ReplaceInFont(ByVal f As MsWord.Font)
            Replacer.ApplyInColorProperty(f)

            ' Underline color is a separate property from the font color, so it is tested and
            ' replaced on its own.
            If Replacer.ColorMustBeReplaced(f.UnderlineColor) Then
                f.UnderlineColor = CType(NewColor, MsWord.WdColor)
            End If
        End Sub

        Private Sub ReplaceInText(ByVal mainRng As MsWord.Range)
            Dim f As MsWord.Find = mainRng.Find
            ' fnt and replacementFnt are references to the Find object's search and replacement
            ' formatting, so setting their colors defines what is matched and what it becomes.
            Dim fnt As MsWord.Font = f.Font
            Dim replacementFnt As MsWord.Font = f.Replacement.Font
            ' ClearFormatting resets the search formatting before each pass, so the previous
            ' pass's criterion (for example the font color) is not combined with the next one.
            f.ClearFormatting()
            fnt.Color = CType(ColorToReplace, MsWord.WdColor)
            replacementFnt.Color = CType(NewColor, MsWord.WdColor)
            ExecuteFind(f)
            f.ClearFormatting()
            fnt.UnderlineColor = CType(ColorToReplace, MsWord.WdColor)
            replacementFnt.UnderlineColor = CType(NewColor, MsWord.WdColor)
            ExecuteFind(f)

            ' Every WdBorderType value is tried, and values that do not apply to a font throw and
            ' are skipped by the empty Catch.
            For Each brdType As MsWord.WdBorderType In [Enum].GetValues(GetType(MsWord.WdBorderType))
                Try
                    f.ClearFormatting()
                    fnt.Borders.Item(brdType).Color = CType(ColorToReplace, MsWord.WdColor)
                    replacementFnt.Borders.Item(brdType).Color = CType(NewColor, MsWord.WdColor)
                    ExecuteFind(f)
                Catch
                End Try
            Next

            ' The same passes are repeated on each linked range of this story until NextStoryRange
            ' returns Nothing.
            Dim nextRange As MsWord.Range = mainRng.NextStoryRange
            If nextRange IsNot Nothing Then
                ReplaceInText(nextRange)
            End If
        End Sub

        Private Shared Sub ExecuteFind(ByVal f As MsWord.Find)
            With f
                ' An empty search text with Format = True matches any text by its formatting
                ' alone, and wdReplaceAll with wdFindContinue applies the replacement formatting
                ' across the whole range.
                .Text = ""
                .Forward = True
                .Wrap = MsWord.WdFindWrap.wdFindContinue
                .Format = True
                .MatchCase = False
                .MatchWholeWord = False
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False

                .Execute(Replace:=MsWord.WdReplace.wdReplaceAll)
            End With
        End Sub

        Private Sub ReplaceInShapesAndTables(ByVal rng As MsWord.Range)
            Dim rngShapeRange As MsWord.ShapeRange = rng.ShapeRange
            For Each sh As MsWord.Shape In rngShapeRange
                ReplaceInShape(sh)
            Next
            Dim rngInlineShapes As MsWord.InlineShapes = rng.InlineShapes
            For Each inlineSh As MsWord.InlineShape In rngInlineShapes
                ReplaceInShape(inlineSh)
            Next
            Dim rngTables As MsWord.Tables = rng.Tables
            For Each tab As MsWord.Table In rngTables
                ReplaceInTable(tab)
            Next
        End Sub

        ''' <summary>
        ''' sh is typed as Object so Shape and InlineShape can both use this method, with Line and
        ''' Fill resolved by late binding.
        ''' </summary>
        Private Sub ReplaceInShape(ByVal sh As Object)
            Replacer.ApplyInForeColorAndBackColorProperties(sh.Line)
            Replacer.ApplyInForeColorAndBackColorProperties(sh.Fill)
        End Sub

        Private Sub ReplaceInTable(ByVal table As MsWord.Table)
            ' Only cell borders are changed here, and each cell of each row goes through
            ' ReplaceInBorders.
            For Each row As MsWord.Row In table.Rows
                For Each c As MsWord.Cell In row.Cells
                    ReplaceInBorders(c.Borders)
                Next
            Next
        End Sub

        Private Sub ReplaceInBorders(ByVal obj As MsWord.Borders)
            For Each brd As MsWord.Border In obj
                ' Each border has its own Try, so one border that rejects the color change does
                ' not stop the others.
                Try
                    Replacer.ApplyInColorProperty(brd)
                Catch
                End Try
            Next
        End Sub
    End Class
End Namespace
