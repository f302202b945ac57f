' Shared helpers for Excel interop work, grouped in a class that cannot be instantiated. They
' check path lengths, export a range or chart as an image, copy ranges with their layout and
' shapes to another sheet, copy fonts, open workbooks read-only, align themes between workbooks,
' create xlsx workbooks, and inspect names, charts, sheets and the current selection. Several
' routines pass data through the Windows clipboard and switch Application.ScreenUpdating on,
' restoring the caller's value in a Finally block. Temporary files go under
' Common.Config.FileSystem.Temp, and the nested ApplicationState class reports the selection kind
' and whether Excel is in cell edit mode.
Imports System.Reflection
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Application
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Namespace Tools

    Public NotInheritable Class ToolsExcel

        ''' <summary>
        ''' The private constructor leaves only the shared members usable.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "Path Names"

        Friend Shared Function IsValidExcelFilePath(ByVal filepath As String) As Boolean
            ' Count is the LINQ character count, so a path of 217 characters passes and one of 218
            ' or more fails; a Nothing path throws rather than returning False.
            If filepath.Count < 218 Then Return True
            Return False
        End Function

#End Region

        ''' <summary>
        ''' The range or chart is copied to the clipboard and read back as a bitmap, so any earlier
        ''' clipboard content is replaced. The result is Nothing when the clipboard holds no bitmap.
        ''' </summary>
        Friend Shared Function RngOrChartToImg(ByVal rngOrChart As Object, ByVal type As ImportExcel.ExportTypes) As Drawing.Image
            Dim appE = CType(rngOrChart.application, MsExcel.Application)
            Dim InitialisedValue = appE.ScreenUpdating
            Try
                ' Screen updating is forced on for the copy, and the Finally block restores the
                ' caller's setting even when the copy or the cast throws.
                appE.ScreenUpdating = True
                If type = ImportExcel.ExportTypes.Range Then
                    Dim rng As MsExcel.Range = CType(rngOrChart, MsExcel.Range)
                    rng.CopyPicture(MsExcel.XlPictureAppearance.xlScreen, MsExcel.XlCopyPictureFormat.xlBitmap)
                Else
                    Dim chart As MsExcel.Chart = CType(rngOrChart, MsExcel.Chart)
                    chart.ChartArea.Copy()
                End If
                Dim clpdtImage As Windows.Forms.IDataObject = Windows.Forms.Clipboard.GetDataObject()
                ' GetData returns Object, and the late-bound conversion to Drawing.Image happens
                ' on return; autoConvert True lets the clipboard convert other image formats to a
                ' bitmap.
                Return clpdtImage.GetData(Windows.Forms.DataFormats.Bitmap, True)
            Finally
                appE.ScreenUpdating = InitialisedValue
            End Try
        End Function

        ''' <summary>
        ''' Each area of rng is pasted to destSheet so the block keeps its shape relative to the
        ''' top-left corner of all areas, placed at A1. For areas B3:C4 and E6, startRow is 3 and
        ''' startCol is 2, so the first area lands in A1:B2 (rows 3-3+1 to 3-3+2) and the second in
        ''' D4 (row 6-3+1, column 5-2+1). Shapes whose top-left corner falls inside an area are
        ''' pasted as well.
        ''' </summary>
        Friend Shared Sub CopyRangeToSheet(ByVal rng As MsExcel.Range, ByVal destSheet As MsExcel.Worksheet)
            ' Copy range
            ' Sources: Plenty, and notably:
            'http://www.thespreadsheetguru.com/Blog/Lists/Posts/Post.aspx?ID=37
            Dim destRng As MsExcel.Range = Nothing
            Dim areaRng As MsExcel.Range
            Dim startRow As Integer = rng.Row
            Dim startCol As Integer = rng.Column
            Dim uperLeftRow As Integer = rng.Top
            Dim uperLeftColumn As Integer = rng.Left

            ' The first pass only finds the smallest row, column, Top and Left over all areas, so
            ' the second pass can place every area relative to one common origin.
            For Each areaRng In rng.Areas
                startRow = Math.Min(startRow, areaRng.Row)
                startCol = Math.Min(startCol, areaRng.Column)
                uperLeftRow = Math.Min(uperLeftRow, areaRng.Top)
                uperLeftColumn = Math.Min(uperLeftColumn, areaRng.Left)
            Next

            For Each areaRng In rng.Areas

                With destSheet
                    destRng = .Range(.Cells(areaRng.Row - startRow + 1, areaRng.Column - startCol + 1), .Cells(areaRng.Row - startRow + areaRng.Rows.Count, areaRng.Column - startCol + areaRng.Columns.Count))
                End With
                areaRng.Copy()
                ' Column widths go first and the formats they bring are cleared right away; the
                ' following row-format paste carries row heights and is cleared the same way.
                destRng.PasteSpecial(MsExcel.XlPasteType.xlPasteColumnWidths,
                                     MsExcel.XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                     Missing.Value, Missing.Value)
                destRng.ClearFormats()

                areaRng.EntireRow.Copy()
                destRng.EntireRow.PasteSpecial(MsExcel.XlPasteType.xlPasteFormats,
                                               MsExcel.XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                               Missing.Value, Missing.Value)
                destRng.EntireRow.ClearFormats()
                areaRng.Copy()
                ' The full paste keeps the source theme colours. Cells that end up merged must be
                ' split before the later value and format pastes; if UnMerge fails, the user gets
                ' an ErrorMessageException instead of the interop error.
                destRng.PasteSpecial(MsExcel.XlPasteType.xlPasteAllUsingSourceTheme,
                                     MsExcel.XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                     Missing.Value, Missing.Value)
                Try
                    destRng.UnMerge()
                Catch ex As Exception
                    Log.[Error]("Could not ungroup cells (this might be linked to ListObjects)", ex, "CopyRangeToSheet")
                    Throw New ErrorMessageException(Common.Language.Messages.Instance.Excel.RangeCannotContainMergedCells)
                End Try
                areaRng.Copy()
                ' Values and then formats are pasted over the unmerged cells, so the destination
                ' holds plain values with the source formatting.
                destRng.PasteSpecial(MsExcel.XlPasteType.xlPasteValues,
                                     MsExcel.XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                     Missing.Value, Missing.Value)
                destRng.PasteSpecial(MsExcel.XlPasteType.xlPasteFormats,
                                     MsExcel.XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                     Missing.Value, Missing.Value) 'format should be on for sure
                ' The loop runs over every shape on the source sheet once per area, so each area
                ' decides separately which shapes belong to it.
                For Each shp As MsExcel.Shape In areaRng.Worksheet.Shapes
                    If shp.Type = MsoShapeType.msoComment Then
                        Log.Info(String.Format("Should not copy {0}", shp.Name))
                        Continue For
                    End If
                    Log.Info(String.Format("Checking if shape {0} is hidden", shp.Name))
                    ' A shape is skipped only when both its top-left and its bottom-right cell are
                    ' hidden; a shape that is partly visible is still copied.
                    If shp.TopLeftCell.Hidden AndAlso shp.BottomRightCell.Hidden Then
                        Log.Info(String.Format("Should not copy shape {0}", shp.Name))
                        Continue For
                    End If
                    If shp.Type = MsoShapeType.msoAutoShape OrElse shp.Type = MsoShapeType.msoChart OrElse shp.Type = MsoShapeType.msoEmbeddedOLEObject OrElse shp.Type = MsoShapeType.msoGroup OrElse shp.Type = MsoShapeType.msoPicture OrElse shp.Type = MsoShapeType.msoSmartArt OrElse shp.Type = MsoShapeType.msoTextBox Then
                        'the shape's top-left corner is in the selected range
                        If areaRng.Left + areaRng.Width >= shp.Left AndAlso shp.Left >= areaRng.Left AndAlso areaRng.Top <= shp.Top AndAlso shp.Top <= areaRng.Top + areaRng.Height Then
                            ' The shape is pasted at A1 of the activated destination sheet and
                            ' then moved, since Paste places it relative to the selection.
                            shp.Copy()
                            destSheet.Parent.Activate()
                            destSheet.Select()
                            destSheet.Cells(1, 1).select()
                            destSheet.Paste()
                            Dim newShp As MsExcel.Shape
                            ' After a chart is pasted the selection is its ChartArea, whose
                            ' Parent.Parent is the chart object holding the ShapeRange; other
                            ' shapes expose ShapeRange on the selection itself.
                            If TypeOf destSheet.Application.Selection Is MsExcel.ChartArea Then
                                newShp = destSheet.Application.Selection.parent.parent.shaperange(1)
                            Else
                                newShp = destSheet.Application.Selection.shaperange(1)
                            End If
                            ' Top and Left are measured in points, so subtracting the source
                            ' origin keeps the shape's offset from the pasted block's upper-left
                            ' corner.
                            newShp.Top = shp.Top - uperLeftRow
                            newShp.Left = CSng(shp.Left - rng.Left)
                        End If
                    End If
                Next
            Next
            ' The destination workbook is activated and the last pasted area is selected, so the
            ' user sees the copy; with an empty Areas collection destRng would still be Nothing
            ' here.
            destSheet.Parent.Activate()
            destRng.Select()

        End Sub

        ''' <summary>
        ''' Properties are read from targetFont and written into startFont, so startFont is the one
        ''' that changes.
        ''' </summary>
        Public Shared Sub ApplyFont(ByRef startFont As MsExcel.Font, ByRef targetFont As MsExcel.Font)
            With targetFont
                startFont.Name = .Name
                startFont.Bold = .Bold
                startFont.Italic = .Italic
                startFont.Underline = .Underline
                startFont.Size = .Size
                startFont.Color = .Color
                startFont.Strikethrough = .Strikethrough
                startFont.Background = .Background
            End With
        End Sub

        ''' <summary>
        ''' When a workbook with the same file name is already open in Excel, the file is copied to
        ''' tempWbFile and that copy is opened instead; otherwise the original is opened. Both opens
        ''' pass 2 for UpdateLinks and True for ReadOnly.
        ''' </summary>
        Friend Shared Function OpenInReadOnly(ByVal wbInfo As IO.FileInfo, ByVal tempWbFile As IO.FileInfo) As MsExcel.Workbook
            Dim srcWb As MsExcel.Workbook = Nothing
            Dim appE = CType(Engine.Excel.Application, MsExcel.Application)
            Try
                ' in this case we do not need to reopen still a different copy
                srcWb = appE.Workbooks.Item(wbInfo.Name)
                tempWbFile = wbInfo.CopyTo(tempWbFile.FullName, True)
            Catch
            End Try
            If srcWb Is Nothing Then
                srcWb = appE.Workbooks.Open(wbInfo.FullName, 2, True)
            Else
                srcWb = appE.Workbooks.Open(tempWbFile.FullName, 2, True)
            End If
            Return srcWb
        End Function

        ''' <summary>
        ''' Errors are swallowed, so a failed theme transfer leaves destWb as it was and the caller
        ''' carries on.
        ''' </summary>
        Public Shared Sub TryCopyThemeAcrossWBs(ByVal sourceWb As MsExcel.Workbook, ByVal destWb As MsExcel.Workbook)
            Try
                If IsColorThemesMatch(sourceWb, destWb) Then Return
                ' The tick count makes the file name unique per call; the same file is written for
                ' the colour scheme, then overwritten by the font scheme, each saved and loaded in
                ' turn.
                Dim tempFile = New IO.FileInfo(IO.Path.Combine(Common.Config.FileSystem.Temp, "TempThemeFile" & Now.Ticks.ToString() & ".xml"))
                If Not tempFile.Exists Then
                    sourceWb.Theme.ThemeColorScheme.Save(tempFile.FullName)
                    destWb.Theme.ThemeColorScheme.Load(tempFile.FullName)
                    sourceWb.Theme.ThemeFontScheme.Save(tempFile.FullName)
                    destWb.Theme.ThemeFontScheme.Load(tempFile.FullName)
                End If
                ' The 56-entry workbook palette is copied even when the temp file already existed
                ' and the scheme copy was skipped.
                destWb.Colors = sourceWb.Colors
            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Every MsoThemeColorSchemeIndex value is compared by RGB, then palette entries 1 through
        ''' 56. Any exception counts as a mismatch, which makes TryCopyThemeAcrossWBs go on to copy.
        ''' </summary>
        Private Shared Function IsColorThemesMatch(ByVal sourceWb As MsExcel.Workbook, ByVal destWb As MsExcel.Workbook) As Boolean
            Try
                Dim msoTheem = sourceWb.Theme.ThemeColorScheme
                Dim ptTm = destWb.Theme.ThemeColorScheme
                For Each scheme As MsoThemeColorSchemeIndex In [Enum].GetValues(GetType(MsoThemeColorSchemeIndex))
                    If msoTheem.Colors(scheme).RGB <> ptTm.Colors(scheme).RGB Then Return False
                Next
                For i = 1 To 56
                    If sourceWb.Colors(i) <> destWb.Colors(i) Then Return False
                Next
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a wb to the specified excel application. Both xlsm and xlsx contain themefiles in "\xl\theme\theme*"
        ''' </summary>
        ''' <param name="appE"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function AddXlsxWorkbook(ByVal appE As MsExcel.Application) As MsExcel.Workbook
            Dim wb = appE.Workbooks.Add
            ' A new workbook already saved as Open XML is returned as is; otherwise it is saved to
            ' a temp xlsx and reopened as a template, so the returned workbook starts from the
            ' xlsx format.
            If wb.FileFormat = MsExcel.XlFileFormat.xlOpenXMLWorkbook Then Return wb
            Dim tempFileForWb = New IO.FileInfo(IO.Path.Combine(Common.Config.FileSystem.Temp, "LorviLin.xlsx"))
            Dim numTempFile = 1
            ' Candidate names run LorviLin.xlsx, LorviLin1.xlsx, LorviLin2.xlsx and so on. The
            ' loop moves to the next name even when the delete succeeds.
            While tempFileForWb.Exists
                Try
                    tempFileForWb.SaferDelete()
                Catch ex As Exception
                    Log.Error("Could not remove template file used to force default wb to be xml workbook.", ex)
                End Try
                tempFileForWb = New IO.FileInfo(IO.Path.Combine(Common.Config.FileSystem.Temp, "LorviLin" & numTempFile & ".xlsx"))
                numTempFile += 1
            End While
            ' The temporary workbook is closed after the save so the file can serve as a template
            ' for Workbooks.Add and then be deleted.
            wb.SaveAs(tempFileForWb.FullName, Common.Enums.XlFileFormat2007.xlDefaultFormat)
            wb.Close()
            Try
                ' The Finally block tries to delete the template file after Add returns or fails;
                ' a failed delete is only logged.
                Return appE.Workbooks.Add(tempFileForWb.FullName)
            Finally
                Try
                    tempFileForWb.SaferDelete()
                Catch ex As Exception
                    Log.Error("Could not remove template file used to force default wb to be xml workbook.", ex)
                End Try
            End Try
        End Function

        Public Shared Function IsValidAfterSheetMoved(name As MsExcel.Name) As Boolean
            Try
                Dim nameRefersTo As String = name.RefersTo
                ' A name is rejected when its reference contains a broken "#REF!" or a "'["
                ' external workbook prefix; reading RefersTo may throw, and that also counts as
                ' invalid.
                Return Not nameRefersTo.Contains("#REF!") AndAlso Not nameRefersTo.Contains("'[")
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' DebuggerNonUserCode keeps the debugger from stopping on the exception ParentGroup throws
        ''' for an ungrouped chart, which here is the normal False path.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Shared Function IsPartOfShapeGroup(ByVal chartobj As MsExcel.ChartObject) As Boolean
            Try
                '1 pick the chartobject and transform it to a shape range:
                Dim shranChart As MsExcel.ShapeRange = chartobj.ShapeRange
                '2 try to access the group of the shape range:
                Dim shChartGroup As MsExcel.Shape = shranChart.ParentGroup
                'Here: the ParentGroup function was successful so we found a group with that chart.
                Return True
            Catch
                'The chart either doesn't exist or is not grouped.
                Return False
            End Try
        End Function

        Public Shared Function GetWorkbook(chart As MsExcel.Chart) As MsExcel.Workbook
            Dim wb As MsExcel.Workbook = Nothing
            ' A chart sheet's parent is the workbook itself; an embedded chart goes chart,
            ' ChartObject, Worksheet, Workbook, and that late-bound walk runs inside
            ' RpcRetryWrapper.RetryAction.
            If TypeOf chart.Parent Is MsExcel.Workbook Then
                wb = CType(chart.Parent, MsExcel.Workbook)
            Else
                Dim action As New RpcRetryWrapper()
                action.RetryAction(
                    Sub()
                        Dim parent = chart.Parent
                        Dim parent2 = parent.Parent
                        wb = CType(parent2.Parent, MsExcel.Workbook)
                    End Sub)
            End If
            Return wb
        End Function


        Public Shared Function GetWorkbook(rng As MsExcel.Range) As MsExcel.Workbook
            ' The late-bound walk goes from Range to its Worksheet, then to that sheet's Workbook.
            Return rng.Parent.Parent
        End Function

        ''' <summary>
        ''' Get the number of cells in rng that are visible to the user.
        ''' </summary>
        ''' <param name="rng"></param>
        ''' <returns></returns>
        Public Shared Function GetNonHiddenCellsCount(ByRef rng As MsExcel.Range) As Integer
            ' The count starts at the function's implicit value of zero. A cell counts only when
            ' neither its column nor its row is hidden, so a 3-by-2 range with one hidden row
            ' gives 4.
            For Each eCell As MsExcel.Range In rng.Cells
                Dim eCellEntireColumn = eCell.EntireColumn
                Dim eCellEntireRow = eCell.EntireRow
                If Not (eCellEntireColumn.Hidden OrElse eCellEntireRow.Hidden) Then
                    GetNonHiddenCellsCount += 1
                End If
            Next
        End Function

        ''' <summary>
        ''' To check if a sheet exists or no
        ''' </summary>
        ''' <param name="wsName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function IsExistingWs(ByVal wb As MsExcel.Workbook, wsName As String) As Boolean

            Dim ws As MsExcel.Sheets = wb.Worksheets
            For Each sht As Object In ws
                Dim currentSht As MsExcel.Worksheet = CType(sht, MsExcel.Worksheet)
                ' The names are compared after ToLower on both sides, so "Sheet1" matches
                ' "SHEET1"; each item of Worksheets is cast to Worksheet.
                If wsName.ToLower = currentSht.Name.ToLower Then Return True
            Next
            Return False

        End Function

#Region "APIs"

        ''' <summary>
        ''' The values are the type codes of Application.InputBox's Type argument, which can be
        ''' added together; Formula is 0 and so adds nothing when combined.
        ''' </summary>
        <Flags()>
        Private Enum InputBoxTypes
            ''' <summary>
            ''' A formula
            ''' </summary>
            Formula = 0
            ''' <summary>
            ''' A number.
            ''' </summary>
            Number = 1
            ''' <summary>
            ''' Text (a string).
            ''' </summary>
            Text = 2
            ''' <summary>
            ''' The logical value TRUE or FALSE.
            ''' </summary>
            Logical = 4
            ''' <summary>
            ''' A cell reference, as a Range object.
            ''' </summary>
            Range = 8
            ''' <summary>
            ''' An error value, such as #N/A.
            ''' </summary>
            ErrorValue = 16

            ''' <summary>
            ''' An array of values.
            ''' </summary>
            Array = 64
        End Enum

        Public Shared Function GetSourceRangeFromUser() As MsExcel.Range
            Dim InitialisedValue As Boolean = Engine.Excel.Application.ScreenUpdating
            Dim appExcel As MsExcel.Application = CType(Engine.Excel.Application, MsExcel.Application)
            ' Screen updating is turned on so the sheet redraws while the user picks cells; the
            ' Finally block restores the earlier value.
            Engine.Excel.Application.ScreenUpdating = True
            Try
                Dim getRng As Object = appExcel.InputBox("", Common.Language.Messages.Instance.Excel.PleaseSelectRange, Type:=InputBoxTypes.Range)
                ' On Cancel the input box returns a Boolean rather than a Range, so TryCast yields
                ' Nothing, just as the Catch does for errors.
                Dim Rng As MsExcel.Range = TryCast(getRng, MsExcel.Range)
                Return Rng
            Catch
                Return Nothing
            Finally
                Engine.Excel.Application.ScreenUpdating = InitialisedValue
            End Try
        End Function

#End Region

        Public Class ApplicationState

            Private Sub New()
            End Sub

            ''' <summary>
            ''' The checks run in order, so a Range selection wins first, and an active chart is
            ''' reported as chart content before drawing objects are tested. A Nothing application
            ''' gives SelTypeNothing.
            ''' </summary>
            Public Shared Function GetSelectionType(ByRef appXls As MsExcel.Application) As ExcelSelectionType

                If appXls Is Nothing Then Return ExcelSelectionType.SelTypeNothing

                If TypeOf (appXls.Selection) Is MsExcel.Range Then
                    Return ExcelSelectionType.SelTypeRange
                ElseIf appXls.ActiveChart IsNot Nothing Then
                    Return ExcelSelectionType.SelTypeChartContent
                ElseIf TypeOf (appXls.Selection) Is MsExcel.DrawingObjects Then
                    Return ExcelSelectionType.SelTypeShapeRange
                ElseIf appXls.Selection Is Nothing Then
                    Return ExcelSelectionType.SelTypeNothing
                Else
                    Return ExcelSelectionType.SelTypeOthers
                End If

            End Function

            '---------------------------------------------------------------------------------------
            ' Procedure : ExcelIsInEditMode
            ' Purpose   : Returns TRUE if Excel is in Edit Mode and not interactive
            '---------------------------------------------------------------------------------------
            Public Shared Function ExcelIsInEditMode(ByVal appE As MsExcel.Application, Optional ByVal doNotImpactUI As Boolean = False) As Boolean
                Try
                    If Not doNotImpactUI Then
                        Dim activeWin As MsExcel.Window = appE.ActiveWindow
                        If activeWin Is Nothing Then Return False
                        ' When several sheets are selected together, toggling Interactive is
                        ' avoided and the command-bar check below is used instead.
                        If activeWin.GetSelectedSheetsCount() > 1 Then doNotImpactUI = True
                    End If
                    If Not doNotImpactUI Then
                        ' If Interactive is already False the method reports False without
                        ' probing.
                        If appE.Interactive = False Then Return False
                        Try
                            ' Setting Interactive throws while a cell is being edited, so a
                            ' failure here means edit mode and the method returns True.
                            appE.Interactive = False
                            appE.Interactive = True
                        Catch
                            Return True
                        End Try
                        Return False
                    End If


                    Try
                        With appE.CommandBars
                            'https://msdn.microsoft.com/en-us/library/office/ff194559.aspx
                            Dim saveButton As Microsoft.Office.Core.CommandBarButton = DirectCast(.FindControl(Microsoft.Office.Core.MsoControlType.msoControlButton, 18), Microsoft.Office.Core.CommandBarButton)
                            ' In the fallback path, edit mode is reported when the command-bar
                            ' button found by control id 18 is disabled; any failure in this
                            ' lookup gives False.
                            Return Not saveButton.Enabled
                        End With
                    Catch
                        Return False
                    End Try
                Catch
                    ' An error outside the inner probes, such as reading ActiveWindow, is taken to
                    ' mean Excel is busy editing, so True is returned.
                    Return True
                End Try
            End Function

            ''' <summary>
            ''' Values returned by GetSelectionType, one per branch of its checks.
            ''' </summary>
            Public Enum ExcelSelectionType
                SelTypeNothing = 0
                SelTypeRange = 1
                SelTypeChartContent = 2
                SelTypeShapeRange = 3
                SelTypeOthers = 4
            End Enum
        End Class


    End Class
End Namespace
