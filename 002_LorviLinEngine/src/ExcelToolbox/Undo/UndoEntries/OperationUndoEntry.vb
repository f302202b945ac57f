' Records an undo step for a range operation by building, when the entry is made, a RangeOperation
' of the inverse type over the same sheets and address. The entry is described by the ribbon label
' of the original operation. Its workbook is the one active when the entry is made.
Imports System.ComponentModel

Imports LorviLin.Common
Imports LorviLin.Engine.ExcelToolbox.Operation

Namespace ExcelToolbox.Undo.UndoEntries

    Friend Class OperationUndoEntry
        Inherits UndoEntry

        ''' <summary>
        ''' Undoing runs the inverse operation on the same address of the same sheets.
        ''' </summary>
        Public Sub New(type As OperationType, applyToFormulas As Boolean, selectedSheets As Microsoft.Office.Interop.Excel.Sheets, addressLocal As String)
            MyBase.New(GetDescription(type), selectedSheets.Application.ActiveWorkbook)
            ' Confirmation is turned off, so undoing never prompts about a large range, even if
            ' the original run did.
            Dim inverse As New RangeOperation(GetInverseOperation(type), applyToFormulas, False)
            AddUndoAction(Sub() inverse.PerformOperationOnEntireSelection(selectedSheets, addressLocal))
        End Sub

        Private Shared Function GetDescription(type As OperationType) As String
            Select Case type
                Case OperationType.ChangeSign
                    Return OfficeAddin.LorviLinRibbon.GetLabel("Bsign")
                Case OperationType.Division
                    Return OfficeAddin.LorviLinRibbon.GetLabel("Bdivide")
                Case OperationType.Multiplication
                    Return OfficeAddin.LorviLinRibbon.GetLabel("Bmultiply")
                Case Else
                    Throw New InvalidEnumArgumentException("OperationType")
            End Select
        End Function

        ''' <summary>
        ''' Changing sign undoes itself, while division and multiplication undo each other; an
        ''' undefined type throws, so no entry is created.
        ''' </summary>
        Private Shared Function GetInverseOperation(type As OperationType) As OperationType
            Select Case type
                Case OperationType.ChangeSign
                    Return OperationType.ChangeSign
                Case OperationType.Division
                    Return OperationType.Multiplication
                Case OperationType.Multiplication
                    Return OperationType.Division
                Case Else
                    Throw New InvalidEnumArgumentException("OperationType")
            End Select
        End Function

    End Class

End Namespace
