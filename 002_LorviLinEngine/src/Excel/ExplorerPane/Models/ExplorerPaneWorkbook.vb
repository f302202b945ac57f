' Adapts an Excel interop Workbook to IExplorerPaneWorkbook. It exposes the workbook's worksheets
' and charts, its name, and whether its window is minimized, reading the wrapped workbook on every
' access.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.OfficeWrapper.Sheet

Namespace Excel.ExplorerPane.Models
    ''' <summary>
    ''' Model representing an Excel workbook in the ExplorerPane UI component.
    ''' </summary>
    Public Class ExplorerPaneWorkbook
        Implements IExplorerPaneWorkbook

        Private ReadOnly _workbook As Workbook

        Public Sub New(workbook As Workbook)
            _workbook = workbook
        End Sub

        Public ReadOnly Property Sheets As IEnumerable(Of ISheet) Implements IExplorerPaneWorkbook.Sheets
            Get
                Return _workbook.WorksheetsAndCharts()
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IExplorerPaneWorkbook.Name
            Get
                Try
                    ' Any exception from reading the name is swallowed and reported as Nothing, so
                    ' callers must handle a null name.
                    Return _workbook.Name
                Catch
                    Return Nothing
                End Try
            End Get
        End Property

        Public Function IsMinimized() As Boolean Implements IExplorerPaneWorkbook.IsMinimized
            ' Only the first window is checked, so a workbook with several windows counts as
            ' minimized exactly when that window is.
            Return _workbook.FirstWindow().WindowState = XlWindowState.xlMinimized
        End Function
    End Class
End Namespace
