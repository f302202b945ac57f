' Replaces colors across Excel content by walking every reachable formatting object and passing
' each one to the inherited color helpers; the final decision per color is made by
' Replacer.ColorMustBeReplaced and NewColor. Work starts either from the active workbook or from
' every Excel file found in a folder. Each workbook goes to ReplaceColorInWb, which separates
' worksheets from chart sheets. Worksheets go through their cells, embedded charts and shapes.
' Charts go through their title, legend, data table, areas, series, points, labels, axes and
' shapes. A shared wait form shows progress throughout.
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Integrator
Imports LorviLin.Engine.Tools.UI
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core
Imports LorviLin.Common.Enums
Imports System.IO

Namespace ExcelToolbox.IntegratorTools

    ''' <summary>
    '''     Change color between old and new on Excel
    ''' </summary>
    Friend Class ExcelColorReplacer
        Inherits ColorReplacer

        ''' <summary>
        ''' Runs the replacement on the workbook currently active in Excel; nothing is saved here.
        ''' </summary>
        Protected Overrides Sub ReplaceColorsInActiveDocument()
            ReplaceColorInWb(Engine.Excel.Application.ActiveWorkbook)
        End Sub

        ''' <summary>
        ''' Opens, processes and saves each Excel document one at a time. Any exception counts the
        ''' file as a failure without logging it, and the loop moves on to the next file.
        ''' </summary>
        Protected Overrides Sub ReplaceColorsInFolder(folderPath As String)
            Dim restultSuccess As Integer
            Dim resultFailure As Integer
            For Each file As FileInfo In ListAllOfficeDocuments(folderPath, OfficeAppType.Excel)
                Dim wb As MsExcel.Workbook = Nothing
                Try
                    ' Open is inside the Try so a file that cannot be opened is counted as a
                    ' failure instead of stopping the loop.
                    wb = Engine.Excel.Application.Workbooks.Open(file.FullName)
                    ReplaceColorInWb(wb)
                    ' Save only runs when the whole replacement finished without throwing.
                    wb.Save()
                    restultSuccess += 1
                Catch
                    resultFailure += 1
                Finally
                    ' wb is still Nothing when Open failed, so Close is wrapped in its own Try to
                    ' keep that case from escaping the Finally.
                    Try
                        wb.Close()
                    Catch
                    End Try
                End Try
            Next
            ' Example: three files saved and one thrown gives "Successfully edited 3 files. 1
            ' failed."
            UserDialog.ShowMsgBox("Successfully edited " & restultSuccess & " files. " & resultFailure & " failed.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, Language.Messages.Instance.Common.TitleSuccess)
        End Sub

        Private Sub ReplaceColorInWb(wb As MsExcel.Workbook)
            ' The form is terminated in the Finally block, so it closes even when a sheet throws
            ' partway through.
            Dim frm As WaitForm = WaitForm.GetInstance(True, True)
            frm.SetTitle("Replacing colors in " & wb.Name)
            frm.ShowM(500)
            Try
                Dim sheets As MsExcel.Sheets = wb.Sheets

                ' Sheets holds both worksheets and chart sheets; any other sheet type is skipped.
                For Each s In sheets
                    If TypeOf s Is MsExcel.Worksheet Then
                        ReplaceColorInWorksheet(DirectCast(s, MsExcel.Worksheet))
                    ElseIf TypeOf s Is MsExcel.Chart Then
                        ReplaceColorInChart(DirectCast(s, MsExcel.Chart))
                    End If
                Next
            Finally
                frm.Terminate()
            End Try
        End Sub

        ''' <summary>
        ''' Processes cells first, then embedded charts, then shapes. A failure in the cell pass is
        ''' logged and swallowed, so charts and shapes are still processed. Failures in the chart or
        ''' shape passes are not caught here and propagate to the caller.
        ''' </summary>
        Private Sub ReplaceColorInWorksheet(ws As MsExcel.Worksheet)
            WaitForm.GetInstance(True, True).SetLabel(ws.Name)
            Try
                Dim rg As MsExcel.Range = ws.UsedRange
                Dim cells As MsExcel.Range = rg.Cells

                ' A used range made of exactly one cell is skipped entirely. Excel also reports a
                ' single cell for an empty sheet.
                If cells.Count <> 1 Then
                    ' Every cell is visited individually, so the run time grows with the size of
                    ' the used range.
                    For Each c As MsExcel.Range In cells
                        'Font                                   
                        Dim f As MsExcel.Font = c.Font
                        ApplyInColorProperty(f)

                        'Interior                                
                        Dim i As MsExcel.Interior = c.Interior
                        ApplyInColorProperty(i)

                        'Borders                               
                        ReplaceInBorders(c.Borders)
                    Next
                End If
            Catch ex As Exception
                Log.Error("Change color on sheet " & ws.Name & " failed.", ex, "ReplaceColorInWorksheet")
            End Try

            For Each co As MsExcel.ChartObject In ws.ChartObjects

                WaitForm.GetInstance(True, True).SetLabel(ws.Name & " : " & co.Name)
                ReplaceColorInChart(co.Chart)
            Next

            Dim shapes As MsExcel.Shapes = ws.Shapes

            For Each s As MsExcel.Shape In shapes
                WaitForm.GetInstance(True, True).SetLabel(ws.Name & " : " & s.Name)

                ReplaceColorInShape(s)
            Next
        End Sub

        ''' <summary>
        ''' Chart title, legend and data table are only touched when the chart reports having them;
        ''' the chart area and plot area are always processed.
        ''' </summary>
        Private Sub ReplaceColorInChart(ch As MsExcel.Chart)
            'Chart Title
            If ch.HasTitle Then ReplaceInBorderFillFontObject(ch.ChartTitle)

            'Legend
            If ch.HasLegend Then ReplaceInBorderFillFontObject(ch.Legend)

            'Data Table
            If ch.HasDataTable Then ReplaceInBorderFillFontObject(ch.DataTable)

            'Chart Area
            ReplaceInBorderFillFontObject(ch.ChartArea)

            'Plot Area
            Dim pa As MsExcel.PlotArea = ch.PlotArea

            'Fill
            Dim paFormat As MsExcel.ChartFormat = pa.Format
            ' The plot area's fill goes through the fore/back color helper, and its border goes
            ' through the line-style check in ReplaceInBorders.
            Dim paFill As MsExcel.FillFormat = paFormat.Fill
            'Fill
            ApplyInForeColorAndBackColorProperties(paFill)

            'Borders
            Dim paBorder As MsExcel.Border = pa.Border
            ReplaceInBorders(paBorder)

            ' For each series, the fill and border are handled first, then every point, then the
            ' data labels.
            Dim series As MsExcel.SeriesCollection = ch.SeriesCollection()
            For Each ser As MsExcel.Series In series
                'Fill
                Dim serFormat As MsExcel.ChartFormat = ser.Format
                Dim serFill As MsExcel.FillFormat = serFormat.Fill
                ApplyInForeColorAndBackColorProperties(serFill)

                'Borders
                Dim serBorder As MsExcel.Border = ser.Border
                ReplaceInBorders(serBorder)

                'Points formatting
                For Each p As MsExcel.Point In ser.Points()
                    ' Each point gets the same marker, fill and border handling as described in
                    ' ReplaceInPoint.
                    ReplaceInPoint(p)
                Next

                'DataLabels
                Try
                    ' If fetching or enumerating the labels fails, the rest of this series' labels
                    ' is skipped but the other series and the axes still run. Within each label,
                    ' fill, font and border have separate Try blocks, so one failing part does not
                    ' block the others.
                    Dim dataLabels As MsExcel.DataLabels = ser.DataLabels()
                    For Each dl As MsExcel.DataLabel In dataLabels

                        Dim f As MsExcel.ChartFormat = dl.Format
                        Try
                            'Fill
                            ApplyInForeColorAndBackColorProperties(f.Fill)
                        Catch
                        End Try

                        Try
                            'Font
                            ApplyInColorProperty(dl.Font)
                        Catch
                        End Try

                        Try
                            'Borders
                            ReplaceInBorders(dl.Border)
                        Catch
                        End Try

                    Next
                Catch
                End Try
            Next

            ' Every axis the chart exposes goes through ReplaceInAxis.
            Dim axes As MsExcel.Axes = ch.Axes
            For Each ax As MsExcel.Axis In axes
                ReplaceInAxis(ax)
            Next

            Dim shapes As MsExcel.Shapes = ch.Shapes

            For Each s As MsExcel.Shape In shapes
                ReplaceColorInShape(s)
            Next
        End Sub

        ''' <summary>
        ''' Tick-label font and axis line are always processed. Display unit label and title errors
        ''' are swallowed. Gridline borders go straight to ApplyInColorProperty, without the
        ''' line-style check used in ReplaceInBorders.
        ''' </summary>
        Private Sub ReplaceInAxis(axis As MsExcel.Axis)
            Dim tcl As MsExcel.TickLabels = axis.TickLabels
            'Font
            ApplyInColorProperty(tcl.Font)

            Dim f As MsExcel.ChartFormat = axis.Format

            Dim l As MsExcel.LineFormat = f.Line
            ApplyInForeColorAndBackColorProperties(l)

            Try
                'Axis Display Units
                If axis.HasDisplayUnitLabel Then ReplaceInBorderFillFontObject(axis.DisplayUnitLabel)
            Catch
            End Try

            'Axis Titles
            If axis.HasTitle Then
                Try
                    ReplaceInBorderFillFontObject(axis.AxisTitle)
                Catch
                End Try
            End If

            'GridLines
            'Major
            If axis.HasMajorGridlines Then
                Dim gl As MsExcel.Gridlines = axis.MajorGridlines
                ApplyInColorProperty(gl.Border)
            End If
            'Minor
            If axis.HasMinorGridlines Then
                Dim gl As MsExcel.Gridlines = axis.MinorGridlines
                ApplyInColorProperty(gl.Border)
            End If
        End Sub

        Private Sub ReplaceInPoint(point As MsExcel.Point)
            ' Marker colors are only read when the point has a marker style set.
            If point.MarkerStyle <> MsExcel.XlMarkerStyle.xlMarkerStyleNone Then

                Try
                    ' The property is copied into a local, updated through SetColorIfNeeded's
                    ' ByRef parameter, then written back. Background and foreground each have
                    ' their own Try, so one failing does not block the other.
                    Dim color As Integer
                    With point
                        'MarkerBackgroundColor
                        color = .MarkerBackgroundColor
                        SetColorIfNeeded(color)
                        .MarkerBackgroundColor = color
                    End With

                Catch
                End Try

                Try
                    Dim color As Integer
                    With point
                        'MarkerForegroundColor
                        color = .MarkerForegroundColor
                        SetColorIfNeeded(color)
                        .MarkerForegroundColor = color
                    End With
                Catch
                End Try

            End If

            Dim f As MsExcel.ChartFormat = point.Format
            'Fill
            ApplyInForeColorAndBackColorProperties(f.Fill)

            'Borders
            ReplaceInBorders(point.Border)
        End Sub

        ''' <summary>
        ''' Leaves color as it was unless the replacer's ColorMustBeReplaced accepts it, in which case it becomes
        ''' NewColor.
        ''' </summary>
        Private Sub SetColorIfNeeded(ByRef color As Integer)
            ' Example: if ColorMustBeReplaced accepts 255, the caller's variable becomes NewColor;
            ' otherwise it keeps 255.
            If Replacer.ColorMustBeReplaced(color) Then
                color = NewColor
            End If
        End Sub

        ''' <summary>
        ''' The argument is late-bound, so it only needs Border, Format and Font members at run
        ''' time. It receives chart titles, legends, data tables, chart areas, display unit labels
        ''' and axis titles.
        ''' </summary>
        Private Sub ReplaceInBorderFillFontObject(borderFillFont As Object)
            'Borders
            ApplyInColorProperty(borderFillFont.Border)
            Dim f As MsExcel.ChartFormat = borderFillFont.Format
            'Fill
            ApplyInForeColorAndBackColorProperties(f.Fill)
            'Font
            ApplyInColorProperty(borderFillFont.Font)
        End Sub

        Private Sub ReplaceColorInShape(sh As MsExcel.Shape)
            ' Group shapes are recursed into member by member, so nested groups are reached at any
            ' depth.
            If sh.Type = Office.MsoShapeType.msoGroup Then
                Dim items As MsExcel.GroupShapes = sh.GroupItems
                For Each s As MsExcel.Shape In items
                    ReplaceColorInShape(s)
                Next
            Else
                'Fill
                ApplyInForeColorAndBackColorProperties(sh.Fill)
                'Font
                If sh.TextFrame2.HasText Then
                    ' Text is processed run by run, so each differently formatted stretch has its
                    ' own fill checked.
                    For Each r As Office.TextRange2 In sh.TextFrame2.TextRange.Runs
                        ApplyInForeColorAndBackColorProperties(r.Font.Fill)
                    Next
                End If
                'Line
                ApplyInForeColorAndBackColorProperties(sh.Line)
            End If
        End Sub

        Private Sub ReplaceInBorders(b As MsExcel.Borders)
            ' Casts each integer from 5 through 12 to XlBordersIndex and handles each of those
            ' eight borders separately.
            For x As Integer = 5 To 12
                ReplaceInBorders(b(CType(x, MsExcel.XlBordersIndex)))
            Next
        End Sub

        Private Sub ReplaceInBorders(b As MsExcel.Border)
            ' A border whose LineStyle equals -4142 is left untouched; any other style has its
            ' color property processed.
            If CInt(b.LineStyle) <> -4142 Then
                ApplyInColorProperty(b)
            End If
        End Sub

    End Class

End Namespace
