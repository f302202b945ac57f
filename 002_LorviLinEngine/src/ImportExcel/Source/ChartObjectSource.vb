' Represents an Excel chart embedded in a worksheet as an import source, reaching its chart
' object, worksheet and covered cells through Chart.Parent. Construction refuses charts whose
' container is a chart sheet. Before copying, a collapsed move-and-size chart has its underlying
' cells unhidden so the picture has real dimensions, and the width measured then is kept for
' Width. Grouped charts are reported unavailable, and resizing registers an undo entry before
' changing the chart object.
Imports Excel = Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox
Imports LorviLin.Engine.Tools.Excel
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.Source
Public Class ChartObjectSource
    Inherits ChartSourceBase

    Public Overrides ReadOnly Property SourceType As ExportTypes


    ''' <summary>
    ''' Set only by CopyData when unhiding columns changed the chart; once set, Width returns it
    ''' instead of the live chart object width.
    ''' </summary>
    Private _unhiddenWidth As Double?
    Public Overrides ReadOnly Property Width As Double
        Get
            If (_unhiddenWidth.HasValue) Then Return _unhiddenWidth
            Return ChartObjectWidth
        End Get
    End Property

    Private ReadOnly Property ChartObjectWidth As Double
        Get
            Dim oChObj As MsExcel.ChartObject = Chart.Parent
            Return oChObj.Width
        End Get
    End Property

#Region "Implemented"

    Friend Sub New(id As ExportID, chart As MsExcel.Chart)
        MyBase.New(Tools.ToolsExcel.GetWorkbook(chart), chart, GetSheetWrapper(chart), id)
        _SourceType = ExportTypes.ChartObject
    End Sub

    Protected Overrides Function GetChartName() As String
        Dim oChObj As MsExcel.ChartObject = Chart.Parent
        Return oChObj.Name
    End Function

    Public Overrides ReadOnly Property IsRangeTotallyHidden As Boolean
        Get
            Dim oChObj As MsExcel.ChartObject = Chart.Parent
            Dim ws As MsExcel.Worksheet = oChObj.Parent
            ' The range from the chart's top-left to bottom-right cell is the area it covers; the
            ' chart counts as totally hidden when IsCollectionHidden reports either its rows or
            ' its columns.
            With ws.Range(oChObj.TopLeftCell, oChObj.BottomRightCell)
                Return RangeSourceBase.IsCollectionHidden(.Rows) OrElse RangeSourceBase.IsCollectionHidden(.Columns)
            End With
        End Get
    End Property

    Public Overrides Sub Activate()
        MyBase.Activate()
        SelectChartArea()
    End Sub

    ''' <summary>
    ''' Any error from selecting the chart area is swallowed, so Activate never fails because of it.
    ''' </summary>
    <DebuggerNonUserCode>
    Private Sub SelectChartArea()
        Try

            Chart.ChartArea.Select()
        Catch
        End Try
    End Sub


    Private Shared Function GetSheetWrapper(ch As MsExcel.Chart) As IChartOrSheetWrapper
        Dim oChObj As MsExcel.ChartObject = ch.Parent
        Dim p = oChObj.Parent
        System.Runtime.InteropServices.Marshal.ReleaseComObject(oChObj)
        ' A chart object whose container is a chart sheet is not supported here; the user gets an
        ' error message instead of a sheet wrapper.
        If TypeOf p Is MsExcel.Chart Then

            Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.ChartObjOnChartSheet)
        End If

        Dim ws As MsExcel.Worksheet = p
        Return New SheetWrapper(ws)
    End Function

    Public Overrides Sub CopyData(pictureAppearance As MsExcel.XlPictureAppearance)
        Dim oChObj As MsExcel.ChartObject = Chart.Parent
        Dim vs As RangeVisibilitySwitcher = Nothing

        ' With xlMoveAndSize placement, hidden rows or columns under the chart shrink it to zero
        ' height or width, so those cells are unhidden first; a chart over hidden columns has
        ' width 0 until they are shown.
        If oChObj.Placement = MsExcel.XlPlacement.xlMoveAndSize AndAlso (oChObj.Width = 0 OrElse oChObj.Height = 0) Then
            Dim rng As MsExcel.Range
            Dim ws As MsExcel.Worksheet = oChObj.Parent
            rng = ws.Range(oChObj.TopLeftCell, oChObj.BottomRightCell)
            vs = RangeVisibilitySwitcher.EnsureVisibility(rng, True)
            ' Width is re-read only when columns were unhidden, because only that changes the
            ' chart's width; hidden rows affect its height.
            If vs.ColumnsVisibilityWasModified Then
                _unhiddenWidth = ChartObjectWidth
            End If
        End If

        Dim picCopier As New Tools.PictureCopier(pictureAppearance)
        CopiedAsBitmap = picCopier.CopyPictureAsDisplayedImproved(Chart, Application)
        ' vs stays Nothing when no unhiding was needed, hence the null-conditional call.
        vs?.RestoreVisibility()
    End Sub

    Friend Overrides Function GetAvailability(ByRef makeSheetsVisible As Boolean?) As SourceAvailability
        Dim base = MyBase.GetAvailability(makeSheetsVisible)
        Dim chObj As MsExcel.ChartObject = Chart.Parent
        ' The grouping check runs only after the base checks passed, so an earlier failure reason
        ' takes precedence.
        If base.IsOk AndAlso Tools.ToolsExcel.IsPartOfShapeGroup(chObj) Then
            Log.Info("Update Excel Import: canceled because source chart is member of a group")
            Return New SourceAvailability(SourceAvailability.SourceAvailabilityType.SourceChartIsGrouped)
        End If
        Return base
    End Function

    Public Overrides Sub AskToMakeRangeVisibleIfNeeded()
        If IsRangeTotallyHidden Then
            Dim rngChart As MsExcel.Range
            Dim chObj As MsExcel.ChartObject = Chart.Parent
            Dim ws As MsExcel.Worksheet = chObj.Parent
            With ws.Range(chObj.TopLeftCell, chObj.BottomRightCell)
                ' Only the first covered cell is handed to the visibility prompt.
                rngChart = .Cells(1, 1)
            End With

            RangeSourceBase.ChangeVisibilitIfUserAgrees(rngChart)
        End If
    End Sub

    Protected Overrides Function SpecificResizeBeforeExport(newWidth As Single, newHeight As Single) As Boolean
        Dim chObj As MsExcel.ChartObject = Chart.Parent
        ' The undo entry is registered before any size change is made.
        Dim undoEntry = New ExcelToolbox.Undo.UndoEntries.ExportAndResizeChartObjectUndoEntry(chObj)
        Undo.UndoManager.Register(undoEntry)
        ' A chart with zero height is left unchanged; height follows newHeight only when it is
        ' positive and ExportResizeChartHeight is on, and True is returned either way.
        If chObj.Height <> 0 Then
            chObj.Width = newWidth
            If newHeight > 0 AndAlso Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.ExportResizeChartHeight Then chObj.Height = newHeight
        End If
        Return True
    End Function

#End Region

End Class
End Namespace
