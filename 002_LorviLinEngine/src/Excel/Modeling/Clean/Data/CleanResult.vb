' Carries the outcome of a clean run. On success it holds the file sizes before and after, the
' actions that ran and the workbook's original file format. On failure it holds only an error
' message.
Imports LorviLin.Engine.Excel.Modeling.Clean.Action

Namespace Excel.Modeling.Clean.Data
    Public Class CleanResult

        Public Sub New(isSucceeded As Boolean, ByVal finalReport As FinalReport, actions As IList(Of ICleanAction), originalWorkbookFileFormat As Microsoft.Office.Interop.Excel.XlFileFormat)
            Succeeded = isSucceeded
            OldSize = finalReport.OldSize
            NewSize = finalReport.NewSize
            _actions = actions
            _OriginalWorkbookFileFormat = originalWorkbookFileFormat
        End Sub

        ''' <summary>
        ''' In this failure constructor the sizes stay Nothing, and the action list and file format
        ''' are left unset.
        ''' </summary>
        Public Sub New(ByVal errorMessage As String)
            Succeeded = False
            _ErrorMessage = errorMessage
        End Sub


        Public ReadOnly Property Succeeded As Boolean
        Public ReadOnly Property OldSize As UInteger?
        Public ReadOnly Property NewSize As UInteger?

        Private ReadOnly _actions As IList(Of ICleanAction)

        ''' <summary>
        ''' Finds the first action of type T and returns its report's Success converted to an
        ''' Integer. It returns 0 when no action of that type ran.
        ''' </summary>
        Public Function GetScore(Of T)() As Integer
            Return _actions.Where(Function(action) TypeOf action Is T).Select(Function(action) CInt(action.Report.Success)).FirstOrDefault()
        End Function

        Public ReadOnly Property ErrorMessage As String
        Public ReadOnly Property OriginalWorkbookFileFormat As Microsoft.Office.Interop.Excel.XlFileFormat
    End Class
End Namespace
