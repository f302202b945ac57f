' Chooses the icon template for a link from its Excel export type. The four template properties
' are assigned by whoever uses the selector, and each export type maps to one of them.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Namespace ExcelExport.ExcelLinkManager.LinkIcon
    Public Class LinkIconDataTemplateSelector
        Inherits DataTemplateSelector
        Public Sub New()

        End Sub

        Public Property ChartOrChartObjectDataTemplate As DataTemplate

        Public Property RangeDataTemplate As DataTemplate

        Public Property CellContentDataTemplate As DataTemplate

        Public Property TableDataTemplate As DataTemplate


        ''' <summary>
        ''' The item must be an ImportExcel.ExportTypes value. Chart and ChartObject share one
        ''' template, and RangeContent uses the table template. Any value not listed throws
        ''' InvalidEnumArgumentException rather than falling back to a default template.
        ''' </summary>
        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            Dim exportType As ImportExcel.ExportTypes = CType(item, ImportExcel.ExportTypes)
            Select Case exportType
                Case ImportExcel.ExportTypes.ChartObject, ImportExcel.ExportTypes.Chart
                    Return ChartOrChartObjectDataTemplate
                Case ImportExcel.ExportTypes.Range
                    Return RangeDataTemplate
                Case ImportExcel.ExportTypes.CellContent
                    Return CellContentDataTemplate
                Case ImportExcel.ExportTypes.RangeContent
                    Return TableDataTemplate
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Function
    End Class
End Namespace
