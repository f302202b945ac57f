Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Engine.ExcelToolbox.Undo.UndoEntries

Namespace Excel.Commands
''' <summary>
''' A command on the selected range that the user can undo: the range (its whole rows when
''' EntireRows) is saved before RangeAction changes it, and the undo entry is committed after.
''' Unless a subclass says otherwise, repeating the command runs the same command again.
''' </summary>
Public MustInherit Class UndoableRepeatableRangeCommand
    Implements IRepeatableLorviLinCommand

    Public ReadOnly Property Name As String Implements ILorviLinCommand.Name
    Friend ReadOnly Property CheckList As ExcelEngineCheckList
    Public Property EntireRows As Boolean

    Public ReadOnly Property Checks As IExcelEngineCheckList Implements ILorviLinCommand.Checks
        Get
            Return CheckList
        End Get
    End Property

    Protected Sub New(name As String)
        _Name = name
        _CheckList = New ExcelEngineCheckList(True, True)
    End Sub

    Public Overridable Sub Execute(application As Microsoft.Office.Interop.Excel.Application, checkResults As ExcelEngineCheckResult) Implements ILorviLinCommand.Execute
        ExecuteOnRange(application, checkResults.RangeSelected)
    End Sub

    Protected Sub ExecuteOnRange(application As Microsoft.Office.Interop.Excel.Application, range As Microsoft.Office.Interop.Excel.Range)
        Dim undoEntry As New RangeUndoEntry(Name, application.ActiveWorkbook, range, True, EntireRows)
        ' The user declined to go on with a range too large to be saved.
        If undoEntry.UserContinueRangeSizeConfirmation = False Then Return
        UndoManager.Register(undoEntry)
        RangeAction(range, RangesFormatter.GetUserRangeConfirmation(undoEntry.UserConfirmedRangeSize))
        UndoManager.Commit()
    End Sub

    Protected MustOverride Sub RangeAction(range As Microsoft.Office.Interop.Excel.Range, userConfirmation As ExcelToolbox.Undo.RangeUndo.UserRangeConfirmation)

    Public Overridable Function GetCommandToRepeat() As IRepeatableLorviLinCommand Implements IRepeatableLorviLinCommand.GetCommandToRepeat
        Return Me
    End Function

End Class
End Namespace
