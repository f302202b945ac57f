''' <summary>
''' Wrapper for native Excel.Microsoft.Office.Interop.Excel.PlotArea, implements the <see cref="Excel.MiseEnPage.Wrappers.IAreaWrapper"/> interface.
''' </summary>
Public Class PlotAreaWrapper
    Implements Excel.MiseEnPage.Wrappers.IAreaWrapper

    ''' <summary>
    ''' Wrapped plot area; both properties read directly from it on each access, so they reflect its
    ''' current state.
    ''' </summary>
    Private ReadOnly _plotArea As Microsoft.Office.Interop.Excel.PlotArea

    Public ReadOnly Property Border As Microsoft.Office.Interop.Excel.Border Implements Excel.MiseEnPage.Wrappers.IAreaWrapper.Border
        Get
            Return _plotArea.Border
        End Get
    End Property

    Public ReadOnly Property Format As Microsoft.Office.Interop.Excel.ChartFormat Implements Excel.MiseEnPage.Wrappers.IAreaWrapper.Format
        Get
            Return _plotArea.Format
        End Get
    End Property

    ''' <summary>
    ''' The plot area is stored as given, without a null check, so a Nothing argument fails only
    ''' when a property is read.
    ''' </summary>
    Public Sub New(plotArea As Microsoft.Office.Interop.Excel.PlotArea)
        _plotArea = plotArea
    End Sub
End Class
