' Temporarily changes the hidden state of Excel rows, columns and worksheets, and records every
' change so it can be undone. Rows and columns it unhid go into _hiddenRows and _hiddenColumns,
' while those it hid go into _visibleRows and _visibleColumns. RestoreVisibility replays these
' lists to bring back the earlier state. Worksheets it made visible are stored together with their
' previous visibility and are put back by RestoreWorsheetVisibility or
' RestoreAllWorksheetsVisibilityButMine. A caller gets an instance from EnsureVisibility or
' ForceRangeHiddenState and must call the matching restore method itself, because no change is
' reverted automatically.
Imports Microsoft.Office.Interop.Excel

Imports LorviLin.Engine.ImportExcel.Source

Namespace Tools.Excel
Public Class RangeVisibilitySwitcher

    ''' <summary>
    ''' Holds rows and columns that were hidden before this instance showed them; RestoreVisibility
    ''' hides them again.
    ''' </summary>
    Private ReadOnly _hiddenColumns As List(Of Range) = New List(Of Range)()
    Private ReadOnly _hiddenRows As List(Of Range) = New List(Of Range)()
    ''' <summary>
    ''' Holds rows and columns that were visible before this instance hid them; RestoreVisibility
    ''' shows them again.
    ''' </summary>
    Private ReadOnly _visibleColumns As List(Of Range) = New List(Of Range)()
    Private ReadOnly _visibleRows As List(Of Range) = New List(Of Range)()
    ''' <summary>
    ''' Each value is the sheet's visibility from before it was made visible, so the restore methods
    ''' can return it to hidden or very hidden.
    ''' </summary>
    Private ReadOnly _UnHiddenSheets As Dictionary(Of Worksheet, XlSheetVisibility) = New Dictionary(Of Worksheet, XlSheetVisibility)()


    ''' <summary>
    ''' Returns true if at least one column has been hidden / unhidden
    ''' </summary>
    Public ReadOnly Property ColumnsVisibilityWasModified As Boolean
        Get
            ' Only the two column lists are checked, so changes made to rows alone leave this
            ' False.
            Return _hiddenColumns.Any() OrElse _visibleColumns.Any()
        End Get

    End Property

    ''' <summary>
    ''' If the range is located in hidden rows or columns, temporarily unhide them.
    ''' </summary>
    ''' <param name="rng"></param>
    Public Shared Function EnsureVisibility(rng As Range, Optional throwIfCannotUnhide As Boolean = True) As RangeVisibilitySwitcher

        Dim rows As Range = rng.Rows
        Dim columns As Range = rng.Columns
        ' The height of the whole rows range is 0 only when every row in it is hidden. CInt
        ' rounds, so a total height below about half a point also counts as hidden.
        Dim rowsAreHidden As Boolean = CInt(rows.Height) = 0
        Dim columnsAreHidden As Boolean = CInt(columns.Width) = 0

        Dim visibilitySwitcher As RangeVisibilitySwitcher = New RangeVisibilitySwitcher()

        ' Rows and columns are scanned only when one of them is fully hidden. For example, with
        ' rows 1 to 3 where only row 2 is hidden, the total height is above 0 and nothing is
        ' unhidden. When the scan does run, only the items whose Hidden is True are changed.
        If rowsAreHidden OrElse columnsAreHidden Then
            visibilitySwitcher.UnhideRows(rows, throwIfCannotUnhide)
            visibilitySwitcher.UnhideColumns(columns, throwIfCannotUnhide)
        End If

        ' We keep the hidden rows and columns in a member variable to restore them later.
        Return visibilitySwitcher

    End Function

    ''' <summary>
    ''' If the range is located in hidden rows or columns, temporarily unhide them.
    ''' </summary>
    ''' <param name="rng"></param>
    Public Shared Sub EnsurePartialVisibility(rng As Range, Optional throwIfCannotUnhide As Boolean = True)
        ' The switcher is local and is not returned, so whatever is unhidden here stays visible;
        ' rows and columns are also checked independently of each other, unlike in
        ' EnsureVisibility.
        Dim visibilitySwitcher As RangeVisibilitySwitcher = New RangeVisibilitySwitcher

        Dim columns As Range = rng.Columns
        If CInt(columns.Width) = 0 Then
            visibilitySwitcher.UnhideColumns(columns, throwIfCannotUnhide)
        End If

        Dim rows As Range = rng.Rows
        If CInt(rows.Height) = 0 Then
            visibilitySwitcher.UnhideRows(rows, throwIfCannotUnhide)
        End If
    End Sub

    Public Sub EnsureWorkSheetVisibility(ws As Worksheet)
        ' A sheet that is already visible is not recorded. A second call for the same sheet finds
        ' it visible, so Add only meets a duplicate key if the sheet was hidden again in between.
        If ws.Visible <> XlSheetVisibility.xlSheetVisible Then
            _UnHiddenSheets.Add(ws, ws.Visible)
            ws.Visible = XlSheetVisibility.xlSheetVisible
        End If
    End Sub


    ''' <summary>
    ''' Reset the visibility of worksheets without making any errors 
    ''' </summary>
    ''' <param name="ws">excluded worksheet</param>
    Public Sub RestoreAllWorksheetsVisibilityButMine(ws As Worksheet)
        ' The keys are copied to a list because entries are removed inside the loop, which would
        ' break enumeration of the dictionary itself.
        Dim sheetKeys As List(Of Worksheet) = _UnHiddenSheets.Keys.ToList()
        For Each sheet As Worksheet In sheetKeys
            Try
                'se produit dans cette condition lors d'un bug machine (car j'ai voulu re afficher la feuille même avec visible =false  ;) )
                If sheet IsNot ws Then
                    sheet.Visible = _UnHiddenSheets(sheet)
                    _UnHiddenSheets.Remove(sheet)
                End If
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Reset the visibility of worksheets
    ''' </summary>
    Public Sub RestoreWorsheetVisibility()
        For Each sheet In _UnHiddenSheets.Keys

            ' Intended to be silent here to avoid lost of time depending of security rights.       
            Try
                sheet.Visible = _UnHiddenSheets(sheet) ' excel 2010 bug in wrong open mode
            Catch
            End Try

        Next
        ' Clearing drops every entry, including the sheets whose restore failed, so those are not
        ' retried.
        _UnHiddenSheets.Clear()
    End Sub

    ''' <summary>
    ''' Unhides the given rows
    ''' </summary>
    ''' <param name="rows"></param>
    Private Sub UnhideRows(rows As Range, throwIfCannotUnhide As Boolean)
        UnhideRowsOrColumns(rows, _hiddenRows, throwIfCannotUnhide)
    End Sub

    ''' <summary>
    ''' Unhides the given columns
    ''' </summary>
    ''' <param name="columns"></param>
    Private Sub UnhideColumns(columns As Range, throwIfCannotUnhide As Boolean)
        UnhideRowsOrColumns(columns, _hiddenColumns, throwIfCannotUnhide)
    End Sub

    Private Shared Sub UnhideRowsOrColumns(rowsOrColumns As Range,
                                           hiddenRowsOrColumns As List(Of Range),
                                           throwIfCannotUnhide As Boolean)
        ' Excel collections are 1-based, so i runs from 1 to Count and rowsOrColumns(i) returns
        ' the i-th row or column of the range.
        Dim itemsNumber As Integer = rowsOrColumns.Count
        For i As Integer = 1 To itemsNumber

            Dim rowOrColumn As Range = rowsOrColumns(i)
            If CBool(rowOrColumn.Hidden) Then
                Try
                    rowOrColumn.Hidden = False
                    ' Only items that were actually unhidden are recorded. When unhiding fails and
                    ' throwIfCannotUnhide is False, the item stays hidden and unrecorded, so
                    ' RestoreVisibility does not touch it.
                    hiddenRowsOrColumns.Add(rowOrColumn)
                Catch
                    If throwIfCannotUnhide Then Throw
                End Try
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Restores the visibility of all hidden columns
    ''' </summary>
    Public Sub RestoreVisibility()
        ' The lists are not cleared, so calling this again applies the same recorded states once
        ' more.
        For Each row As Range In _hiddenRows
            row.Hidden = True
        Next row

        For Each column As Range In _hiddenColumns
            column.Hidden = True
        Next column

        For Each row As Range In _visibleRows
            row.Hidden = False
        Next

        For Each column As Range In _visibleColumns
            column.Hidden = False
        Next

    End Sub

    Public Shared Function ForceRangeHiddenState(range As Range, initialRangeState As InitialRangeState) As RangeVisibilitySwitcher
        Dim visibilitySwitcher As RangeVisibilitySwitcher = New RangeVisibilitySwitcher()
        ' The ids are compared with Range.Row and Range.Column, which are sheet row and column
        ' numbers. For range B2:B4 with hidden ids {3}, row 3 is hidden if it is visible, and rows
        ' 2 and 4 are shown if they are hidden.
        Dim rowsToHide As List(Of Integer) = initialRangeState.GetHiddenRowIds(range).ToList()
        visibilitySwitcher.ForceRowsHiddenState(range, rowsToHide)
        Dim columnsToHide As List(Of Integer) = initialRangeState.GetHiddenColumnIds(range).ToList()
        visibilitySwitcher.ForceColumnsHiddenState(range, columnsToHide)
        Return visibilitySwitcher
    End Function

    Private Sub ForceRowsHiddenState(range As Range, rowsToHide As List(Of Integer))
        Dim rows As Range = range.Rows
        ForceRowsOrColumnsHiddenState(
            rows,
            rowsToHide,
            Function(row As Range) row.Row,
            AddressOf HideRow,
            AddressOf ShowRow)
    End Sub

    Private Sub ForceColumnsHiddenState(range As Range, columnsToHide As List(Of Integer))
        Dim columns As Range = range.Columns
        ForceRowsOrColumnsHiddenState(
            columns,
            columnsToHide,
            Function(column As Range) column.Column,
            AddressOf HideColumn,
            AddressOf ShowColumn)
    End Sub

    Private Shared Sub ForceRowsOrColumnsHiddenState(rowsOrColumns As Range,
                                                     rowsOrColumnsToHide As List(Of Integer),
                                                     getId As Func(Of Range, Integer),
                                                     hide As Action(Of Range),
                                                     show As Action(Of Range))
        For Each rowOrColumn As Range In rowsOrColumns
            Dim isHidden As Boolean = CBool(rowOrColumn.Hidden)
            ' Only items whose state actually changes reach hide or show, so the recording lists
            ' contain real changes only.
            If rowsOrColumnsToHide.Contains(getId(rowOrColumn)) Then
                If Not isHidden Then
                    hide(rowOrColumn)
                End If
            Else
                If isHidden Then
                    show(rowOrColumn)
                End If
            End If
        Next rowOrColumn
    End Sub

    Private Sub HideRow(row As Range)
        ' The row was visible before it was hidden, so it goes into _visibleRows; ShowRow and the
        ' column methods record in the opposite list in the same way.
        _visibleRows.Add(row)
        row.Hidden = True
    End Sub

    Private Sub ShowRow(row As Range)
        _hiddenRows.Add(row)
        row.Hidden = False
    End Sub

    Private Sub HideColumn(column As Range)
        _visibleColumns.Add(column)
        column.Hidden = True
    End Sub

    Private Sub ShowColumn(column As Range)
        _hiddenColumns.Add(column)
        column.Hidden = False
    End Sub
End Class
End Namespace
