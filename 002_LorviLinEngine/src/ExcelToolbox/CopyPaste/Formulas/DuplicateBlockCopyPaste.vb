' Rewrites a block's formulas when it is duplicated to another spot. Precedent references that lie
' wholly inside the source range move by the row and column distance between destination and
' source. All other references stay as they are. GetUpdatedFormulasByPosition handles each cell in
' turn: FormulaRegex extracts its precedents, GetReplacements maps each one to its shifted
' address, and FormulaReplacer rewrites the formula. The offsets are fixed once in the
' constructor.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis

Namespace ExcelToolbox.CopyPaste.Formulas
Public Class DuplicateBlockCopyPaste
    Inherits SpecialCopyPasteBase

    Private ReadOnly _rowOffset As Integer
    Private ReadOnly _columnOffset As Integer
    Private ReadOnly _regexBuilder As FormulaRegexBuilder = New FormulaRegexBuilder()

    Public Sub New(ByVal source As Range, ByVal destination As Range)
        MyBase.New(source, destination)
        ' The offsets come from the top-left corners. For example, source C5 and destination E9
        ' give a column offset of 2 and a row offset of 4.
        _columnOffset = destination.Column - source.Column
        _rowOffset = destination.Row - source.Row
    End Sub

    Protected Overrides Function GetUpdatedFormulasByPosition(ByVal formulaCells As Dictionary(Of RelativeCellPosition, String)) As IDictionary(Of RelativeCellPosition, String)
        Dim updatedPositions As New Dictionary(Of RelativeCellPosition, String)()
        For Each pf In formulaCells
            Dim position = pf.Key
            Dim formula = pf.Value
            Dim precedents = GetPrecedents(formula)
            Dim replacements = GetReplacements(precedents)
            Dim formulaWithUpdatedPrecedents As String = GetFormulaWithUpdatedPrecedents(formula, replacements)
            ' Each position keeps its key. A formula with no precedents inside the block comes
            ' back unchanged.
            updatedPositions(position) = formulaWithUpdatedPrecedents
        Next

        Return updatedPositions
    End Function

    Private Shared Function GetPrecedents(ByVal formula As String) As List(Of String)
        Dim formulaRegex As New FormulaRegex(formula)
        Return formulaRegex.PrecedentsFormulaParts.Select(Function(p) p.TextInFormula).ToList()
    End Function

    Private Function GetReplacements(ByVal precedents As List(Of String)) As Dictionary(Of String, String)
        Dim replacementsKvps = From precedent In precedents
                               Let updatedPrecedent As String = GetUpdatedRange(precedent)
                               Select (precedent, updatedPrecedent)
        ' Distinct collapses repeated (precedent, updated) pairs, since a formula can name the
        ' same reference twice, so ToDictionary does not throw on a duplicate key. Pairs that did
        ' not change are dropped.
        Return replacementsKvps.Distinct().Where(Function(kvp) kvp.precedent <> kvp.updatedPrecedent).ToDictionary(Function(kvp) kvp.precedent, Function(kvp) kvp.updatedPrecedent)
    End Function

    Private Function GetUpdatedRange(ByVal rangeAddress As String) As String
        If Not IsInCopiedRange(rangeAddress) Then
            Return rangeAddress
        Else
            ' Every single-cell reference in the address is shifted, so both corners of a range
            ' like A1:B2 move.
            Return _regexBuilder.SingleCellRegex.Replace(rangeAddress, AddressOf OffsetCellAddress)
        End If
    End Function

    Private Function IsInCopiedRange(ByVal rangeAddress As String) As Boolean
        ' A reference is treated as local when it has no "!", or when it carries this sheet's
        ' name, quoted or not. References to any other sheet are never shifted.
        If Not IsAddressInCurentSheet(rangeAddress) Then Return False
        Try
            Dim rng = Source.Worksheet.Range(rangeAddress)
            Return IsRangeContained(rng, Source)
        Catch
            Return False
        End Try
    End Function

    Private Function IsAddressInCurentSheet(ByVal rangeAddress As String) As Boolean
        Dim sheetName As String = Source.Worksheet.Name
        Dim prefixes As String() = {$"'{sheetName}'!", $"{sheetName}!"}
        Return Not rangeAddress.Contains("!") OrElse prefixes.Any(Function(n) rangeAddress.Contains(n))
    End Function

    Private Shared Function IsRangeContained(range As Range, container As Range) As Boolean
        Dim inter = Engine.Excel.Application.Intersect(range, container)
        If inter Is Nothing Then Return False

        ' A reference counts only when it is fully contained in the source. With source A1:A5, the
        ' reference A1:A10 intersects in 5 of its 10 cells, so it stays unshifted.
        Return inter.Count = range.Count
    End Function

    Private Function OffsetCellAddress(cellAddressMatch As Match) As String
        ' The $ markers are kept in the output, but absolute references are still shifted. For
        ' example, $B$2 with offsets (4, 2) becomes $F$4.
        Dim isRowAbsolute As Boolean = Not String.IsNullOrEmpty(cellAddressMatch.Groups("RowAbsoluteIndicator").Value)
        Dim isColumnAbsolute As Boolean = Not String.IsNullOrEmpty(cellAddressMatch.Groups("ColumnAbsoluteIndicator").Value)
        Return GetOffsettedCellAddress(cellAddressMatch.Value, isRowAbsolute, isColumnAbsolute)
    End Function

    Private Function GetOffsettedCellAddress(ByVal cellAddress As String, ByVal isRowAbsolute As Boolean, ByVal isColumnAbsolute As Boolean) As String
        Dim initialRange = Source.Worksheet.Range(cellAddress)
        Dim offsetedRange = initialRange.Offset(_rowOffset, _columnOffset)
        Dim offsetedAddress As String = offsetedRange.Address(isRowAbsolute, isColumnAbsolute)
        Return offsetedAddress
    End Function

    Private Shared Function GetFormulaWithUpdatedPrecedents(ByVal rawFormula As String, ByVal replacements As Dictionary(Of String, String)) As String
        ' This early return is required. With no keys, the pattern's empty alternative would
        ' match, and the lookup of "" in the replacer would throw.
        If Not replacements.Any() Then Return rawFormula
        Dim replacer As New FormulaReplacer(replacements)
        Return replacer.Replace(rawFormula)
    End Function
End Class
End Namespace
