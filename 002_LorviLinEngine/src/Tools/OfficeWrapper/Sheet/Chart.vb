' Wraps an Excel Chart sheet behind ISheet, mirroring the Worksheet wrapper so that SheetWrapper
' and WorkSheetsAndCharts can treat both kinds alike. Every property is a live COM call on the
' chart. Activation comes in three forms. Activate is the plain call. TryActivate swallows every
' error silently. SafeActivateIfNeeded logs errors and skips the call when the chart is already
' the workbook's active sheet.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.OfficeWrapper.Sheet
    Public Class Chart
        Implements ISheet

        ReadOnly Property Chart As Microsoft.Office.Interop.Excel.Chart

        Public Sub New(chart As Microsoft.Office.Interop.Excel.Chart)
            Me.Chart = chart
        End Sub

        Private ReadOnly Property ISheet_Object As Object Implements ISheet.Object
            Get
                Return Chart
            End Get
        End Property

        Public ReadOnly Property ParentWorkbook As Microsoft.Office.Interop.Excel.Workbook Implements ISheet.ParentWorkbook
            Get
                ' Any exception, including a failed cast when Parent is not a Workbook, yields
                ' Nothing instead of propagating.
                Try
                    Dim obj As Object = Chart.Parent
                    Dim wbk As Microsoft.Office.Interop.Excel.Workbook = CType(obj, Microsoft.Office.Interop.Excel.Workbook)
                    Return wbk
                Catch
                    Return Nothing
                End Try
            End Get
        End Property

        Public ReadOnly Property Index As Integer Implements ISheet.Index
            Get
                Return Chart.Index
            End Get
        End Property

        Public Property Visible As Microsoft.Office.Interop.Excel.XlSheetVisibility Implements ISheet.Visible
            Get
                Return Chart.Visible
            End Get
            Set(value As Microsoft.Office.Interop.Excel.XlSheetVisibility)
                Chart.Visible = value
            End Set
        End Property

        Public Property Name As String Implements ISheet.Name
            Get
                Return Chart.Name
            End Get
            Set(value As String)
                Chart.Name = value
            End Set
        End Property

        Public ReadOnly Property IsProtected As Boolean Implements ISheet.IsProtected
            Get
                ' The chart counts as protected only if its contents are protected and
                ' ProtectionMode (user-interface-only protection) is off. Example: ProtectContents
                ' True with ProtectionMode True gives False, because code can still change the
                ' chart.
                Return Chart.ProtectContents AndAlso Not Chart.ProtectionMode
            End Get
        End Property

        Public ReadOnly Property IsDeleted As Boolean Implements ISheet.IsDeleted
            Get
                ' Reading Name serves as a liveness probe. Any exception, such as the one a
                ' deleted sheet's COM object raises, is taken to mean the sheet is deleted.
                Try
                    Dim tsn As String = Chart.Name
                    Return False
                Catch
                    Return True
                End Try
            End Get
        End Property
        Public Sub Delete() Implements ISheet.Delete
            ' A very hidden chart is made visible before deletion. Charts that are merely hidden
            ' are deleted as they are.
            If Chart.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVeryHidden Then Chart.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
            Chart.Delete()
        End Sub

        Public Sub Activate() Implements ISheet.Activate
            Chart.Activate()
        End Sub

        ''' <summary>
        ''' Compares by reference against the engine's Excel ActiveSheet and returns early if this
        ''' chart is already active. Otherwise it activates the chart and unminimizes the parent
        ''' workbook. Every failure is swallowed, including a Nothing ParentWorkbook.
        ''' </summary>
        Private Sub SafeActivate() Implements ISheet.TryActivate
            Try
                Dim currentActiveSheet As Object = Engine.Excel.Application.ActiveSheet
                If Chart Is currentActiveSheet Then Exit Sub
                Chart.Activate()
                ParentWorkbook.Unminimize()
            Catch
            End Try
        End Sub

        Public Sub SafeActivateIfNeeded() Implements ISheet.SafeActivateIfNeeded
            Try
                If Chart Is Nothing Then Return
                ' Checks for Nothing before touching Parent. Wrap throws
                ' ArgumentOutOfRangeException when the active sheet is neither a worksheet nor a
                ' chart; that exception lands in the logging Catch.
                Dim sheet = SheetWrapper.Wrap(ParentWorkbook.ActiveSheet)
                ' Compares by name, not by reference. Within one workbook, sheet names are unique.
                If Chart.Name = sheet.Name Then
                    Exit Sub
                End If
                ' The parent workbook is activated before the chart.
                ParentWorkbook.ActivateIfNeeded()
                Chart.Activate()
            Catch ex As Exception
                Log.Error("Could not activate sheet", ex)
            End Try
        End Sub
    End Class
End Namespace
