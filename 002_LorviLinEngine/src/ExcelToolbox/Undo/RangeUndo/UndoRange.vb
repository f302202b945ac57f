Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging

Namespace ExcelToolbox.Undo.RangeUndo
    ''' <summary>
    ''' Keeps a copy of a range on a hidden sheet of its workbook, at the same address, so the
    ''' range can be put back as it was. The workbook name RangeName points at the saved range.
    ''' </summary>
    Friend Class UndoRange
        ''' <summary>Above this many cells saving a copy may take minutes, so the user is asked first.</summary>
        Friend Const MaxCellsSavedWithoutAsking As Long = 50000

        Private ReadOnly _sheetName As String
        Private ReadOnly _oldSheetName As String
        Private ReadOnly _rangeName As String
        Private _savedRange As Range
        Private _savedAddress As String

        Public Sub New(sheetName As String, oldSheetName As String, rangeName As String)
            _sheetName = sheetName
            _oldSheetName = oldSheetName
            _rangeName = rangeName
        End Sub

        ''' <summary>
        ''' Whether a copy of the range may be kept: small ranges always, larger ones only once the
        ''' user agreed, now or before.
        ''' </summary>
        Public Shared Function CanBeSaved(range As Range, confirmation As UserRangeConfirmation) As Boolean
            If range Is Nothing Then Return False
            If CLng(range.CountLarge) <= MaxCellsSavedWithoutAsking Then Return True
            Select Case confirmation
                Case UserRangeConfirmation.None, UserRangeConfirmation.UserConfirmedFormatLossWarning
                    Return True
                Case UserRangeConfirmation.YesNo, UserRangeConfirmation.YesNoCheck
                    Return UserDialog.ShowMsgBox(String.Format(Messages.Instance.Excel.LargeRangeWarning, MaxCellsSavedWithoutAsking),
                                                 MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, Messages.Instance.Common.TitleWarning) = MsgBoxResult.Yes
                Case Else
                    Return False
            End Select
        End Function

        Public Shared Sub AddName(workbook As Workbook, name As String, range As Range)
            workbook.Names.Add(Name:=name, RefersTo:=range, Visible:=False)
        End Sub

        ''' <summary>
        ''' Copies the range (its whole rows when entireRows) onto the hidden undo sheet. The
        ''' format cycle keeps its sheet very hidden; the range undo keeps it hidden.
        ''' </summary>
        Public Function Save(range As Range, isFormatCycle As Boolean, entireRows As Boolean, onlyFormat As Boolean) As Boolean
            Try
                Dim source As Range = If(entireRows, range.EntireRow, range)
                Dim sourceSheet As Worksheet = source.Worksheet
                Dim workbook As Workbook = CType(sourceSheet.Parent, Workbook)
                Dim undoSheet = GetOrCreateUndoSheet(workbook, If(isFormatCycle, XlSheetVisibility.xlSheetVeryHidden, XlSheetVisibility.xlSheetHidden))
                sourceSheet.Activate()
                undoSheet.Cells.Clear()
                source.Copy(Destination:=undoSheet.Range(source.Address))
                AddName(workbook, _rangeName, source)
                _savedRange = source
                _savedAddress = source.Address(External:=True)
                Return True
            Catch ex As Exception
                Log.Error("undo : couldn't copy the range to the undo sheet", ex)
                Return False
            End Try
        End Function

        Public Function CanBeRestored(range As Range, entireRows As Boolean) As Boolean
            If _savedAddress Is Nothing OrElse range Is Nothing Then Return False
            Try
                Dim target As Range = If(entireRows, range.EntireRow, range)
                Return target.Address(External:=True) = _savedAddress AndAlso FindSheet(CType(target.Worksheet.Parent, Workbook), _sheetName) IsNot Nothing
            Catch
                Return False
            End Try
        End Function

        Public Sub Restore(range As Range, entireRows As Boolean)
            CopyBack(If(entireRows, range.EntireRow, range))
        End Sub

        ''' <summary>Puts the saved cells back over rangeToRestore, then selects what the user had selected.</summary>
        Public Sub Restore(rangeToRestore As Range, selectedRange As Range)
            CopyBack(rangeToRestore)
            selectedRange?.Select()
        End Sub

        Private Sub CopyBack(target As Range)
            Dim workbook As Workbook = CType(target.Worksheet.Parent, Workbook)
            Dim undoSheet = FindSheet(workbook, _sheetName)
            If undoSheet Is Nothing Then Throw New InvalidOperationException("Nothing was saved to restore.")
            undoSheet.Range(target.Address).Copy(Destination:=target)
        End Sub

        ''' <summary>Forgets what was saved. False when the undo sheet could not be emptied.</summary>
        Public Overridable Function Clear() As Boolean
            Try
                If _savedRange IsNot Nothing Then
                    Dim workbook As Workbook = CType(_savedRange.Worksheet.Parent, Workbook)
                    FindSheet(workbook, _sheetName)?.Cells.Clear()
                End If
                _savedRange = Nothing
                _savedAddress = Nothing
                Return True
            Catch ex As Exception
                Log.Error("undo : couldn't clear the undo sheet", ex)
                Return False
            End Try
        End Function

        Private Function GetOrCreateUndoSheet(workbook As Workbook, visibility As XlSheetVisibility) As Worksheet
            Dim oldSheet = FindSheet(workbook, _oldSheetName)
            If oldSheet IsNot Nothing Then
                Dim alerts = workbook.Application.DisplayAlerts
                workbook.Application.DisplayAlerts = False
                oldSheet.Visible = XlSheetVisibility.xlSheetVisible
                oldSheet.Delete()
                workbook.Application.DisplayAlerts = alerts
            End If
            Dim undoSheet = FindSheet(workbook, _sheetName)
            If undoSheet Is Nothing Then
                undoSheet = CType(workbook.Worksheets.Add(After:=workbook.Worksheets(workbook.Worksheets.Count)), Worksheet)
                undoSheet.Name = _sheetName
            End If
            undoSheet.Visible = visibility
            Return undoSheet
        End Function

        Private Shared Function FindSheet(workbook As Workbook, name As String) As Worksheet
            For Each sheet As Object In workbook.Worksheets
                Dim worksheet = TryCast(sheet, Worksheet)
                If worksheet IsNot Nothing AndAlso worksheet.Name = name Then Return worksheet
            Next
            Return Nothing
        End Function
    End Class
End Namespace
