Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Integrator

Namespace PowerPoint.Integrator
    ''' <summary>
    ''' Replaces one colour by another in PowerPoint: in the fills, outlines and text of every
    ''' shape of the slides, layouts and masters, inside groups and tables too.
    ''' </summary>
    Friend Class PowerPointColorReplacer
        Inherits ColorReplacer

        Protected Overrides Sub ReplaceColorsInActiveDocument()
            ReplaceColorInPresentation(Engine.PowerPoint.Application.ActivePresentation)
        End Sub

        ''' <summary>
        ''' Each presentation is opened without a window, changed, saved and closed; one that fails
        ''' is counted and the next one is done.
        ''' </summary>
        Protected Overrides Sub ReplaceColorsInFolder(folderPath As String)
            Dim successCount As Integer
            Dim errorCount As Integer
            For Each file In ListAllOfficeDocuments(folderPath, OfficeAppType.PowerPoint)
                Dim presentation As Presentation = Nothing
                Try
                    presentation = Engine.PowerPoint.Application.Presentations.Open(file.FullName, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoFalse)
                    ReplaceColorInPresentation(presentation)
                    presentation.Save()
                    successCount += 1
                Catch
                    errorCount += 1
                Finally
                    presentation?.Close()
                End Try
            Next
            UserDialog.ShowMsgBox("Successfully edited " & successCount & " files. " & errorCount & " failed.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleSuccess)
        End Sub

        Friend Sub ReplaceColorInPresentation(presentation As Presentation)
            For Each design As Design In presentation.Designs
                ReplaceInShapes(design.SlideMaster.Shapes)
                For Each layout As CustomLayout In design.SlideMaster.CustomLayouts
                    ReplaceInShapes(layout.Shapes)
                Next
            Next
            For Each slide As Slide In presentation.Slides
                ReplaceInShapes(slide.Shapes)
            Next
        End Sub

        Private Sub ReplaceInShapes(shapes As IEnumerable)
            For Each shape As Shape In shapes
                ReplaceInShape(shape)
            Next
        End Sub

        Private Sub ReplaceInShape(shape As Shape)
            If shape.Type = MsoShapeType.msoGroup Then
                ReplaceInShapes(shape.GroupItems)
                Return
            End If
            If shape.HasTable = MsoTriState.msoTrue Then
                For row = 1 To shape.Table.Rows.Count
                    For column = 1 To shape.Table.Columns.Count
                        ReplaceInShape(shape.Table.Cell(row, column).Shape)
                    Next
                Next
            End If
            ApplyInForeColorAndBackColorProperties(shape.Fill)
            ' An outline is no FillFormat: the replacer's line member skips the fill's checks.
            DirectCast(Replacer, Tools.Office.FormatColorReplacer).ReplaceInLineFormat(shape.Line)
            If shape.HasTextFrame = MsoTriState.msoTrue Then
                Dim text = shape.TextFrame.TextRange
                For run = 1 To text.Runs().Count
                    Replacer.ApplyInObjectWithRgbProperty(text.Runs(run, 1).Font.Color)
                Next
            End If
        End Sub
    End Class
End Namespace
