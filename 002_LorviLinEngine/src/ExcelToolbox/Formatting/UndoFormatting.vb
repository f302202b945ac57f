' Stores a range's prior formatting through the UndoRange base, under the sheet and range names
' given to its constructor, and remembers the format applied with the last store.
Imports LorviLin.Engine.ExcelToolbox.Undo.RangeUndo
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.Formatting
    Friend Class UndoFormatting
        Inherits UndoRange

        Private Const OldSheetName As String = "upsundocycle"
        Private Const SheetName As String = "LORVILIN_UndoFormatting"
        Private Const RangeName As String = "_UNDO31X31X_"

        Private _formatAppliedDuringLastSave As RngFormatItem
        Public ReadOnly Property FormatAppliedDuringLastSave As RngFormatItem
            Get
                Return _formatAppliedDuringLastSave
            End Get
        End Property


        Public Sub New()
            MyBase.New(SheetName, OldSheetName, RangeName)
        End Sub

        Public Function StoreFormatting(rng As MsExcel.Range, appliedFormat As RngFormatItem,
                                        userRangeConfirmation As UserRangeConfirmation, entireRows As Boolean) _
            As Boolean

            ' Returns False without touching the remembered format when the range can't be saved;
            ' otherwise the format is recorded before Save runs, so it stays recorded even if Save
            ' returns False.
            If Not CanBeSaved(rng, userRangeConfirmation) Then Return False
            _formatAppliedDuringLastSave = appliedFormat
            Return Save(rng, True, entireRows, True)

        End Function

        ''' <summary>
        ''' The remembered format is dropped only when the base clear succeeds.
        ''' </summary>
        Public Overrides Function Clear() As Boolean
            Dim result = MyBase.Clear
            If result Then
                _formatAppliedDuringLastSave = Nothing
            End If
            Return result
        End Function

    End Class
End Namespace
