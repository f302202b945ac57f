Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Namespace Tools.Extensions

    ''' <summary>
    ''' Extension methods for Excel Chart object
    ''' </summary>
    <HideModuleName>
    Public Module ExcelChartExtensions

        ''' <summary>
        ''' Method which can be used to check the chart availability.
        ''' Ugly, but I haven't found a better way to prevent code breaking when the same broken files are opened.
        ''' </summary>
        <Extension>
        <DebuggerNonUserCode>
        Friend Function IsChartShapesAvailable(chart As MsExcel.Chart) As Boolean
            ' Reading Shapes is the whole probe. Any exception from that read counts as
            ' unavailable, and the value read is discarded.
            Try
                Dim s As MsExcel.Shapes = chart.Shapes
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Checks if the chart has a size.
        ''' Charts with no size exist in "ghost charts" cases of corrupted files for example
        ''' </summary>
        ''' <param name="chart"></param>
        <Extension>
        Public Sub ThrowIfChartHasNullSize(chart As MsExcel.Chart)
            ' A zero-sized chart whose top-left cell is hidden does not raise the message. Only
            ' visible zero-sized charts are rejected.
            If ChartHasNullSize(chart) AndAlso Not IsHidden(chart) Then
                Throw New ImpossibleActionMessageException(Messages.Instance.ExcelWordPptLink.UpdateResults.NullSizedChartErrorMessage)
            End If
        End Sub

        ''' <summary>
        ''' Determines whether [has null size] [the specified chart].
        ''' </summary>
        ''' <param name="chart">The chart.</param>
        ''' <returns>
        '''   <c>true</c> if [has null size] [the specified chart]; otherwise, <c>false</c>.
        ''' </returns>
        Private Function ChartHasNullSize(chart As MsExcel.Chart) As Boolean
            ' A chart area with both dimensions non-zero is enough to pass. A zero chart area
            ' alone is not, so the embedding ChartObject is checked next.
            With chart.ChartArea
                If .Height <> 0 AndAlso .Width <> 0 Then
                    'chart area is not null
                    Return False
                End If
            End With

            ' Only embedded charts have a ChartObject as Parent. For a chart on a chart sheet the
            ' TryCast gives Nothing.
            Dim chartObject = TryCast(chart.Parent, MsExcel.ChartObject)
            If chartObject Is Nothing Then
                'chart is on a chart sheet and has null area, as safe as charts with null chart areas can be
                Return True
            End If

            ' An embedded chart counts as null-sized only if its container also has zero height or
            ' zero width.
            Return chartObject.Height = 0 OrElse chartObject.Width = 0
        End Function

        ''' <summary>
        ''' Determines whether the specified chart is hidden or not
        ''' </summary>
        ''' <param name="chart">The chart.</param>
        ''' <returns>
        '''   <c>true</c> if the specified chart is hidden; otherwise, <c>false</c>.
        ''' </returns>
        <Extension>
        Public Function IsHidden(chart As MsExcel.Chart) As Boolean
            Dim chartObject = TryCast(chart.Parent, MsExcel.ChartObject)
            ' Charts on chart sheets are never reported as hidden.
            If chartObject Is Nothing Then Return False

            ' Only the hidden state of the top-left cell's row or column is checked, not the whole
            ' area the chart covers.
            Return chartObject.TopLeftCell.Hidden
        End Function

        ''' <summary>
        ''' Try to select a chart object or activate a the chart sheet.
        ''' An error message is thrown if something goes wrong.
        ''' </summary>
        ''' <param name="chart">The Chart</param>
        <Extension>
        Public Sub SafeSelect(chart As MsExcel.Chart)
            Try
                ' Embedded charts are selected through their container, while chart sheet charts
                ' are activated.
                Dim chartObject = TryCast(chart.Parent, MsExcel.ChartObject)
                If chartObject IsNot Nothing Then
                    chartObject.Select()
                Else
                    chart.Activate()
                End If
            Catch ex As Exception
                Log.[Error]("Could not select Chart", ex)
                ' The error is logged and then rethrown unchanged, so callers still see the
                ' failure.
                Throw
            End Try
        End Sub
        
        ''' <summary>
        ''' Determines if the chart has X values, X values are used for bubble Charts and most XY Charts
        ''' </summary>
        ''' <param name="chart">The affected Chart</param>
        ''' <returns>True if chart has X values otherwise false</returns>
        <Extension>
        Public Function ChartHasXValues(chart As MsExcel.Chart) As Boolean
            Try
                ' Any exception while reading the first series' X values gives False.
                Dim xValues = CType(chart, MsExcel._Chart).SeriesCollection().Item(1).XValues
            Catch
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Tries to get the chart group or returns nothing otherwise
        ''' This is the only way to handle some old Excel compatibility charts issue
        ''' </summary>
        <Extension>
        Public Function TryGetChartGroup(chart As MsExcel.Chart) As MsExcel.ChartGroup

            'Charts that cause error

            Try
                ' ChartGroups is read through the _Chart interface and is 1-based, so this is the
                ' first group only. Any failure gives Nothing, so callers must handle Nothing.
                Return DirectCast(CType(chart, MsExcel._Chart).ChartGroups(1), MsExcel.ChartGroup)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Tries to get the first parent shape of the given Chart.
        ''' 
        ''' Used mainly to manage the case where a Chart object is inside a Ole Object
        ''' </summary>
        <Extension>
        Public Function TryGetFirstParentShape(chart As MsExcel.Chart) As MsExcel.Shape
            ' Charts on chart sheets have no parent shape, so Nothing is returned before any COM
            ' call.
            If SaferIsInChartSheet(chart) Then Return Nothing

            Try
                Dim chartObject = TryCast(chart.Parent, MsExcel.ChartObject)
                ' Only the first shape of the container's ShapeRange is returned.
                Return If(chartObject IsNot Nothing, chartObject.ShapeRange.Item(1), Nothing)
            Catch
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Safely returns shapes from this chart, returning nothing in case of error.
        ''' </summary>
        <DebuggerNonUserCode>
        <Extension()>
        Public Function TryGetShapesOrNothing(chart As MsExcel.Chart) As MsExcel.Shapes
            Try
                ' Callers must handle Nothing, which stands for any failure reading Shapes.
                Return chart.Shapes
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Checks if the specified axis exists or not.
        ''' This line can trigger the error - 2147352567 - Exception from HRESULT: 0x80020009 (DISP_E_EXCEPTION)
        ''' due to Office versions incompatibilities
        ''' </summary>
        ''' <param name="chart">The Chart</param>
        ''' <param name="axisType">The axis type</param>
        ''' <returns></returns>
        <DebuggerNonUserCode>
        <Extension()>
        Public Function SaferHasAxis(chart As MsExcel.Chart, axisType As MsExcel.XlAxisType) As Boolean
            Try
                ' Any exception is reported as False, so an axis that exists can still read as
                ' missing.
                Return chart.HasAxis(axisType)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Checks if the specified axis exists or not.
        ''' This line can trigger the error - 2147352567 - Exception from HRESULT: 0x80020009 (DISP_E_EXCEPTION)
        ''' due to Office versions incompatibilities (for example Office 2016 on some PCs)
        ''' </summary>
        ''' <param name="chart">The Chart</param>
        ''' <param name="axisType">The axis type</param>
        ''' <param name="axisGroup">The axis group</param>
        ''' <returns></returns>
        <DebuggerNonUserCode>
        <Extension()>
        Public Function SaferHasAxis(chart As MsExcel.Chart, axisType As MsExcel.XlAxisType, axisGroup As MsExcel.XlAxisGroup) As Boolean
            Try
                ' Same rule as the overload without a group: any exception gives False.
                Return chart.HasAxis(axisType, axisGroup)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Safely gets the axis
        ''' This code can trigger the error - 2146827284 - Method 'Axes' of Object '_Chart' failed.
        ''' due to Office versions incompatibilities
        ''' </summary>
        ''' <param name="chart">The Chart</param>
        ''' <param name="axisType">The axis type</param>
        ''' <param name="axisGroup">The axis group</param>
        ''' <returns>The axis if it exists, Nothing otherwise</returns>
        <DebuggerNonUserCode>
        <Extension()>
        Public Function SaferGetAxis(chart As MsExcel.Chart, axisType As MsExcel.XlAxisType, axisGroup As MsExcel.XlAxisGroup) As MsExcel.Axis
            Try
                ' HasAxis is checked first so Axes is only called for an axis reported present.
                ' Every failure path returns Nothing.
                If Not chart.SaferHasAxis(axisType, axisGroup) Then Return Nothing
                Dim axis As MsExcel.Axis = CType(chart, MsExcel._Chart).Axes(axisType, axisGroup)
                Return If(axis.Exists(), axis, Nothing)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Determines whether this instance is in chart sheet.
        ''' </summary>
        ''' <param name="chart">The chart.</param>
        ''' <returns>
        '''   <c>true</c> if [is in chart sheet]; otherwise, <c>false</c>.
        ''' </returns>
        <DebuggerNonUserCode>
        <Extension()>
        Public Function SaferIsInChartSheet(chart As MsExcel.Chart) As Boolean
            ' True whenever Parent is not a ChartObject, which covers chart sheet charts.
            Dim chartObject = TryCast(chart.Parent, MsExcel.ChartObject)
            Return chartObject Is Nothing
        End Function

        ''' <summary>
        ''' Forces the number format on value axis.
        ''' </summary>
        ''' <param name="chart">The chart.</param>
        ''' <param name="numberFormatLocal">The number format local.</param>
        <Extension()>
        Public Sub ForceNumberFormatOnValueAxis(chart As MsExcel.Chart, numberFormatLocal As String)
            ' Presence is tested without an axis group, but only the primary value axis is changed
            ' below.
            If Not chart.SaferHasAxis(MsExcel.XlAxisType.xlValue) Then Return 
            ' Nothing leaves the existing format untouched.
            If numberFormatLocal Is Nothing Then Return 
            Try
                CType(chart, MsExcel._Chart).Axes(MsExcel.XlAxisType.xlValue, MsExcel.XlAxisGroup.xlPrimary).TickLabels.NumberFormatLocal = numberFormatLocal
                ' Unlinking keeps the tick labels from following the source cells' number format.
                CType(chart, MsExcel._Chart).Axes(MsExcel.XlAxisType.xlValue, MsExcel.XlAxisGroup.xlPrimary).TickLabels.NumberFormatLinked = False

            Catch ex As Exception
                ' Failure is logged and swallowed, so the caller goes on with the previous format.
                Log.Error("Could not apply number format on value axis", ex)
            End Try
        End Sub

    End Module


End Namespace
