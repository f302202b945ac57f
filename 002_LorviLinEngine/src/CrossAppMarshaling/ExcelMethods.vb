Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Config
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.Engine.ExcelExport.Source
Imports LorviLin.Engine.ExcelToolbox.Charts
Imports LorviLin.Engine.ExcelToolbox.Charts.Charting
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.DirtyIndicator
Imports LorviLin.Engine.ImportExcel.HighlightLinks
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.SizingGuide
Imports LorviLin.Engine.Excel
Imports LorviLin.Engine.Excel.Commands.Other
Imports LorviLin.Engine.Tools.Extensions

Namespace CrossAppMarshaling
''' <summary>
''' Excel-side entry points that the other add-in calls. Most bodies run inside InvokeExposedMethod.
''' </summary>
Public Class ExcelMethods
    Inherits LorviLinOleMarshalObject
    Implements IExcelMethods

    Public Function ExposedIsRunningFromTests() As Boolean Implements IExcelMethods.ExposedIsRunningFromTests
        'must implement an IsRunningFromTests for accessing from unit tests outside of the current assembly
        Return InvokeExposedMethod(Function() EnvironmentDetector.IsRunningFromTests)
    End Function

    ''' <summary>
    ''' Same as <see cref="WorkbookParser.GetSourceTableInWb"/> but exposed
    '''<seealso cref="IExcelMethods.ExposedGetSourceTableInWb"/>
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="uid"></param>
    ''' <param name="uid2"></param>
    ''' <returns></returns>
    Public Function ExposedGetSourceTableInWb(wb As Workbook, uid As String, uid2 As String) As Microsoft.Office.Interop.Excel.Name() Implements IExcelMethods.ExposedGetSourceTableInWb
        Return InvokeExposedMethod(Function() ImportExcel.Source.WorkbookParser.GetSourceTableInWb(wb, uid, uid2))
    End Function

    ''' <summary>
    ''' Same as <see cref="WorkbookParser.GetSourceTableInWb"/> but exposed
    '''<seealso cref="IExcelMethods.ExposedGetSourceTablesInWb"/>
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="uid"></param>
    ''' <param name="uid2"></param>
    ''' <returns></returns>
    Public Function ExposedGetSourceTablesInWb(wb As Workbook, uid As String(), uid2 As String()) As Microsoft.Office.Interop.Excel.Name() Implements IExcelMethods.ExposedGetSourceTablesInWb
        ' The plural form passes arrays of ids to the same GetSourceTableInWb name as the single
        ' form.
        Return InvokeExposedMethod(Function() ImportExcel.Source.WorkbookParser.GetSourceTableInWb(wb, uid, uid2))
    End Function

    ''' <summary>
    ''' Same as <see cref="WorkbookParser.GetSourceChartInWb"/> but exposed
    '''<seealso cref="IExcelMethods.ExposedGetSourceChartInWb"/>
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="uid"></param>
    ''' <param name="uid2"></param>
    ''' <returns></returns>
    Public Function ExposedGetSourceChartInWb(wb As Workbook, uid As String, uid2 As String) As Microsoft.Office.Interop.Excel.Chart() Implements IExcelMethods.ExposedGetSourceChartInWb
        Return InvokeExposedMethod(Function() ImportExcel.Source.WorkbookParser.GetSourceChartInWb(wb, uid, uid2))
    End Function

    ''' <summary>
    ''' Same as <see cref="WorkbookParser.GetSourceChartInWb"/> but exposed
    '''<seealso cref="IExcelMethods.ExposedGetSourceChartsInWb"/>
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="uid"></param>
    ''' <param name="uid2"></param>
    ''' <returns></returns>
    Public Function ExposedGetSourceChartsInWb(wb As Workbook, uid As String(), uid2 As String()) As Microsoft.Office.Interop.Excel.Chart() Implements IExcelMethods.ExposedGetSourceChartsInWb
        Return InvokeExposedMethod(Function() ImportExcel.Source.WorkbookParser.GetSourceChartInWb(wb, uid, uid2))
    End Function

    Public Function ExposedGetExportResizeRatio(xlsApp As Microsoft.Office.Interop.Excel.Application) As Double Implements IExcelMethods.ExposedGetExportResizeRatio
        ' The ratio comes from the effective account settings and passes through Single on its way
        ' to the Double result.
        Return InvokeExposedMethod(Function() CSng(Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.ExportResizeRatio))
    End Function


    ''' <summary>
    ''' Copy and also record export so that the previously copied source is updated first
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="singleCellExportedAsText"></param>
    ''' <param name="pictureAppearance"></param>
    Public Sub ExposedCopySourceToClipBoardAndRecordExport(source As Object, singleCellExportedAsText As Boolean, pictureAppearance As XlPictureAppearance) Implements IExcelMethods.ExposedCopySourceToClipBoardAndRecordExport
        InvokeExposedMethod(
            Sub()
                ' This is a local rebuild of the caller's source. Anything RecordExport or
                ' CopyData changes on it reaches the caller only through the write-backs below.
                Dim importSource As IImportSource = SourceCopier.GetSourceCopy(source)
                Dim excelApp As Microsoft.Office.Interop.Excel.Application = source.Application
                'Hides any dirty indicator on the sheet so they are not snapshot exported as icon on the first line
                ExcelIndicatorHandler(Of LinksHilighterFactory).TryHideInSheet(excelApp.ActiveSheet)
                ' Both indicator kinds are hidden before CopyData takes the snapshot. Moving this
                ' after the copy would let them show up in it.
                ExcelIndicatorHandler(Of SizingGuideFactory).TryHideInSheet(excelApp.ActiveSheet)
                'note impossible to record an export on copy for cell content
                '(because when we click on PP icon, we can paste the source's content
                'somewhere else, changing the contents of the source) => racing condition if
                'importSource = Cell Content
                importSource.RecordExport("")
                ' The copy runs after RecordExport, so the export is already recorded when the
                ' data goes to the clipboard.
                importSource.CopyData(pictureAppearance)
                source.CopiedAsBitmap = importSource.CopiedAsBitmap
                ' These write-backs let the caller's object see the bitmap flag and source info
                ' that the copy set.
                source.SetSourceInfo(importSource.SourceInfo)
                ' SourceType is read back from the caller's object after SetSourceInfo.
                Dim sourceType As ExportTypes = source.SourceType

                'This is a dirty hack for legacy copier for cell content
                If sourceType = ExportTypes.CellContent Then
                    'This is an attempt to prevent layout
                    'change when copy/pasting text with trailing spaces, see #4800
                    source.Text = CObj(importSource).Text
                End If

                If sourceType = ExportTypes.Range Then
                    'This is an attempt to prevent layout
                    'change when copy/pasting range with hidden col, see 4901
                    source.UnhiddenWidth = CObj(importSource).UnhiddenWidth
                End If

            End Sub)
    End Sub


    Public Sub ExposedCopyValuesToRangeContentSource(source As Object) Implements IExcelMethods.ExposedCopyValuesToRangeContentSource
        ' DirectCast throws InvalidCastException unless the source rebuilds as a
        ' RangeContentSource.
        Dim importSource As IImportSource = SourceCopier.GetSourceCopy(source)
        Dim rangeContentSource = DirectCast(importSource, RangeContentSource)
        rangeContentSource.CopyValues()
        ' The values live on the local copy until they are assigned back to the caller's object
        ' here.
        source.RangeValues = rangeContentSource.RangeValues
    End Sub

    Public Sub ExposedUnrecordExport(source As Object) Implements IExcelMethods.ExposedUnrecordExport
        InvokeExposedMethod(
            Sub()
                ' Unrecording works on a fresh rebuild of the source, not on an object kept from
                ' the earlier copy.
                Dim importSource As IImportSource = SourceCopier.GetSourceCopy(source)
                importSource.UnrecordExport()
            End Sub)

    End Sub

    Public Sub SetExportUpdateOngoing(value As Boolean) Implements IExcelMethods.SetExportUpdateOngoing
        InvokeExposedMethod(
            Sub()
                ' Only this add-in's Engine instance gets the flag. The caller sees the change
                ' only through calls into this add-in.
                Engine.Instance.ExportUpdateOngoing = value
            End Sub)
    End Sub

    ''' <summary>
    ''' Using Excel.Undo (Lorvilin)
    ''' </summary>
    Public Sub Undo(workbook As Workbook) Implements IExcelMethods.Undo
        InvokeExposedMethod(
            Sub()
                Engine.Excel.Undo()
            End Sub)
    End Sub

    Public Sub UpdateLorvilinCharts() Implements IExcelMethods.UpdateLorvilinCharts
        InvokeExposedMethod(
            Sub()
                ' If the licence check fails, nothing happens and the caller gets no error or
                ' result to tell it so.
                If Tools.Licensing.LicensingSystem.CheckLicense() Then
                    Engine.Excel.TryToUpdateCharts()
                End If
            End Sub)
    End Sub

    Public Sub CreateChart(type As ChartType) Implements IExcelMethods.CreateChart
        InvokeExposedMethod(
            Sub()
                If Tools.Licensing.LicensingSystem.CheckLicense() Then
                    ' The chart builder is chosen from the requested chart type.
                    Dim b As IChartBuilder = ChartBuilderFactory.GetChartBuilder(type)
                    Engine.Excel.TryToCreateChart(b)
                End If
            End Sub)
    End Sub

    Public Sub SmartFormatSelection() Implements IExcelMethods.SmartFormatSelection
        InvokeExposedMethod(
            Sub()
                If Tools.Licensing.LicensingSystem.CheckLicense() Then
                    ' The string is the name given to the command when it is invoked.
                    Dim cmd = New SmartFormatCommand("Smart Format")
                    Engine.Excel.CommandInvoker.Invoke(cmd)
                End If
            End Sub)
    End Sub

    ''' <summary>
    ''' Exports current selection or table to PowerPoint
    ''' </summary>
    Public Sub ExportSelectionToPowerPoint() Implements IExcelMethods.ExportSelectionToPowerPoint
        InvokeExposedMethod(
            Sub()
                If Tools.Licensing.LicensingSystem.CheckLicense() Then
                    ' The Word export below uses the same options and parameters; only the
                    ' destination and the command name differ.
                    Dim options As New ExportOptions(False, False, True)
                    Dim params As New ParametersForExport(options, False)
                    Engine.Excel.TryToExport(ImportExcel.ExportDestination.Powerpoint, params, "Export to PowerPoint")
                End If
            End Sub)
    End Sub

    ''' <summary>
    ''' Exports current selection or table to Word
    ''' </summary>
    Public Sub ExportSelectionToWord() Implements IExcelMethods.ExportSelectionToWord
        InvokeExposedMethod(
            Sub()
                If Tools.Licensing.LicensingSystem.CheckLicense() Then
                    Dim options As New ExportOptions(False, False, True)
                    Dim params As New ParametersForExport(options, False)
                    Engine.Excel.TryToExport(ImportExcel.ExportDestination.Word, params, "Export to Word")
                End If
            End Sub)
    End Sub
End Class
End Namespace
