Imports Microsoft.Office.Interop.Excel

Namespace Tools.Excel.FormulaAnalysis

    ''' <summary>
    ''' A reference read by a formula, with the sheet that holds the formula.
    ''' </summary>
    Public Class Precedent
        Inherits FormulaPart

        Private ReadOnly _part As PrecedentFormulaPart
        Private _range As Range
        Private _rangeLookedUp As Boolean

        Public ReadOnly Property ParentWorksheet As Worksheet

        Public Sub New(cellSheet As Worksheet, part As PrecedentFormulaPart)
            MyBase.New(part.PositionInFomula, part.TextInFormula)
            ParentWorksheet = cellSheet
            _part = part
        End Sub

        Public ReadOnly Property ThreeDLeft As String
            Get
                Return _part.ThreeDLeft
            End Get
        End Property

        Public ReadOnly Property ThreeDRight As String
            Get
                Return _part.ThreeDRight
            End Get
        End Property

        ''' <summary>The path and name of the referenced workbook; empty for the formula's own workbook.</summary>
        Public ReadOnly Property WbFullname As String
            Get
                Return _part.WbFullName
            End Get
        End Property

        Public ReadOnly Property IsInClosedWorkbook As Boolean
            Get
                Return _part.WbIsClosed
            End Get
        End Property

        Public ReadOnly Property WbFullnameIfClosed As String
            Get
                Return If(IsInClosedWorkbook, _part.WbFullName, Nothing)
            End Get
        End Property

        ''' <summary>
        ''' The referenced range, or Nothing for a reference into a closed workbook, a 3-D reference or
        ''' one that does not resolve.
        ''' </summary>
        Public ReadOnly Property Range As Range
            Get
                If Not _rangeLookedUp Then
                    _rangeLookedUp = True
                    _range = LookUpRange()
                End If
                Return _range
            End Get
        End Property

        Private Function LookUpRange() As Range
            If IsInClosedWorkbook OrElse Not String.IsNullOrEmpty(ThreeDLeft) Then Return Nothing
            Try
                Dim separator As Integer = TextInFormula.LastIndexOf("!"c)
                If separator < 0 Then Return ParentWorksheet.Range(TextInFormula)
                Dim address As String = TextInFormula.Substring(separator + 1)
                Dim prefix As String = TextInFormula.Substring(0, separator).Trim("'"c)
                Dim sheetName As String = prefix.Substring(prefix.LastIndexOf("]"c) + 1).Replace("''", "'")
                Dim workbook As Workbook = If(_part.ContainsBookName,
                                              ParentWorksheet.Application.Workbooks(_part.Bookname),
                                              CType(ParentWorksheet.Parent, Workbook))
                Return CType(workbook.Worksheets(sheetName), Worksheet).Range(address)
            Catch
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
