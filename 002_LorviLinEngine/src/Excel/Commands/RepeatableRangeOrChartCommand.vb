Namespace Excel.Commands
''' <summary>
''' A command that works on the selected range (undoable, as its base) or on the selected chart
''' part (ChartAction receives Excel's selection).
''' </summary>
Public MustInherit Class RepeatableRangeOrChartCommand
    Inherits UndoableRepeatableRangeCommand

    Protected Sub New(name As String)
        MyBase.New(name)
        CheckList.CheckForRangeSelected = False
        CheckList.CheckForRangeOrChart = True
    End Sub

    Public Overrides Sub Execute(application As Microsoft.Office.Interop.Excel.Application, checkResults As ExcelEngineCheckResult)
        If checkResults.RangeSelected IsNot Nothing Then
            ExecuteOnRange(application, checkResults.RangeSelected)
        ElseIf checkResults.ChartSelected IsNot Nothing Then
            ChartAction(application.Selection)
        End If
    End Sub

    Protected MustOverride Sub ChartAction(selection As Object)

End Class
End Namespace
