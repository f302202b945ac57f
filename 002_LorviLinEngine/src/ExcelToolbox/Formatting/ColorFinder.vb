' Resolves a stored colour to a System.Drawing.Color. For a theme-linked colour, it first converts
' the theme colour and tint through the active workbook's theme colour scheme. If that scheme
' can't be read, it paints a cell on a hidden temporary worksheet, reads back the colour Excel
' computes, and deletes the sheet. Otherwise, or when both theme routes fail, the stored OLE
' colour value is used.
Imports System.Drawing
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions.ExcelWorkbookExtensions
Imports ColorConverter = LorviLin.Common.Style.Colors.ColorConverter

Namespace ExcelToolbox.Formatting
    Friend Class ColorFinder
        Private ReadOnly _linkedToTheme As Boolean
        ''' <summary>
        ''' OLE colour value, held as a Double and converted to Int32 before use.
        ''' </summary>
        Private ReadOnly _color As Double
        Private ReadOnly _themeColor As MsExcel.XlThemeColor
        Private ReadOnly _tintAndShade As Double

        Public Sub New(linkedToTheme As Boolean, color As Double, themeColor As MsExcel.XlThemeColor, tintAndShade As Double)
            _linkedToTheme = linkedToTheme
            _color = color
            _themeColor = themeColor
            _tintAndShade = tintAndShade
        End Sub

        Friend Function GetRgbColor() As Color
            Dim activeWorkbook = Engine.Excel.Application.ActiveWorkbook
            ' Without an active workbook there is no theme to resolve, so a theme-linked colour
            ' falls back to the stored OLE value.
            If _linkedToTheme AndAlso activeWorkbook IsNot Nothing Then
                Dim themeColor = TryGetColorFromThemeColor(activeWorkbook)
                If themeColor IsNot Nothing Then Return themeColor.Value
            End If
            ' Convert.ToInt32 rounds the Double. FromOle reads the value in BGR order, so 255
            ' gives red.
            Dim oleColor = Convert.ToInt32(_color)
            Return System.Drawing.ColorTranslator.FromOle(oleColor)
        End Function

        Private Function TryGetColorFromThemeColor(activeWorkbook As MsExcel.Workbook) As Color?
            Dim themeColorScheme = TryGetThemeColorScheme(activeWorkbook)
            If themeColorScheme IsNot Nothing Then Return ColorConverter.ThemeToRgbColor(themeColorScheme, _themeColor, _tintAndShade)

            Return TryGetColorUsingTempWorksheet(activeWorkbook)
        End Function

        Private Function TryGetColorUsingTempWorksheet(activeWorkbook As MsExcel.Workbook) As Color?
            Const errorMessage As String = "Couldn't retrieve OLE color by applying the theme color to a cell on a temp worksheet"
            Try
                Dim tempWorksheet As MsExcel.Worksheet = Nothing
                Try
                    ' Adding a sheet is not possible on a structure-protected workbook, so this is
                    ' checked and logged before any insertion.
                    If activeWorkbook.ProtectStructure Then
                        Log.Error($"{errorMessage}: the workbook structure is protected, it is not possible to add a temp worksheet.")
                        Return Nothing
                    End If

                    tempWorksheet = InsertTempWorksheet(activeWorkbook)
                    Dim tempCell As MsExcel.Range = tempWorksheet.Cells(1, 1)
                    Dim tempInterior = tempCell.Interior
                    tempInterior.ThemeColor = _themeColor
                    tempInterior.TintAndShade = _tintAndShade

                    Dim oleColor = Convert.ToInt32(tempInterior.Color)
                    Return System.Drawing.ColorTranslator.FromOle(oleColor)
                Finally
                    ' Runs whether the colour was read or an exception occurred, so the hidden
                    ' sheet is deleted on both paths. If insertion failed, tempWorksheet is still
                    ' Nothing and nothing is deleted.
                    DeleteTempWorksheet(tempWorksheet)
                End Try
            Catch ex As Exception
                Log.Error(errorMessage, ex)
                Return Nothing
            End Try
        End Function

        Private Shared Sub DeleteTempWorksheet(tempWorksheet As MsExcel.Worksheet)
            If tempWorksheet Is Nothing Then Return
            Dim excelApp = tempWorksheet.Application
            Dim displayAlerts = excelApp.DisplayAlerts
            Try
                ' Alerts are turned off so Excel's delete confirmation does not block. The
                ' previous setting is restored even if Delete throws.
                excelApp.DisplayAlerts = False
                tempWorksheet.Delete()
            Finally
                excelApp.DisplayAlerts = displayAlerts
            End Try
        End Sub

        Private Shared Function InsertTempWorksheet(activeWorkbook As MsExcel.Workbook) As MsExcel.Worksheet
            Dim worksheets = activeWorkbook.Sheets
            Dim tempWorksheet = CType(worksheets.Add(Before:=System.Reflection.Missing.Value, After:=System.Reflection.Missing.Value, Count:=System.Reflection.Missing.Value, Type:=MsExcel.XlSheetType.xlWorksheet), MsExcel.Worksheet)
            ' Hidden so the temporary sheet is not shown to the user while it exists.
            tempWorksheet.Visible = MsExcel.XlSheetVisibility.xlSheetHidden
            Return tempWorksheet
        End Function

        Private Shared Function TryGetThemeColorScheme(activeWorkbook As MsExcel.Workbook) As Microsoft.Office.Core.ThemeColorScheme
            Try
                ' When any worksheet is protected, the scheme is not read. Returning Nothing, as
                ' any exception here also does, sends the caller to the temporary-worksheet route.
                If activeWorkbook.HasProtectedSheet Then
                    Log.Error("It is not possible to get the workbook theme color scheme because at least one worksheet is protected.")
                    Return Nothing
                End If
                Return activeWorkbook.Theme.ThemeColorScheme
            Catch
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
