Imports Microsoft.Office.Interop.Excel

Namespace Tools.Excel.FormulaAnalysis
    ''' <summary>
    ''' A reference of a formula to the cells it takes values from, with the sheet and range it
    ''' names. A reference to a closed workbook (one written with its path), a 3-D reference or a
    ''' defined name has no range.
    ''' </summary>
    Public Class Precedent
        Inherits FormulaPart

        Private ReadOnly _formulaPart As PrecedentFormulaPart

        ''' <summary>
        ''' The sheet the reference points into; the formula's own sheet when it names none or when
        ''' the sheet cannot be reached.
        ''' </summary>
        Public ReadOnly Property ParentWorksheet As Worksheet

        Public ReadOnly Property Range As Range

        Public Sub New(cellSheet As Worksheet, formulaPart As PrecedentFormulaPart)
            MyBase.New(formulaPart.PositionInFomula, formulaPart.TextInFormula)
            _formulaPart = formulaPart
            ParentWorksheet = If(GetSheet(cellSheet, formulaPart), cellSheet)
            If Not IsInClosedWorkbook AndAlso formulaPart.ThreeDRight Is Nothing Then Range = TryGetRange(ParentWorksheet, formulaPart.TextInFormula)
        End Sub

        Public ReadOnly Property IsInClosedWorkbook As Boolean
            Get
                Return _formulaPart.WbIsClosed
            End Get
        End Property

        Public ReadOnly Property WbFullname As String
            Get
                Return _formulaPart.WbFullName
            End Get
        End Property

        Public ReadOnly Property WbFullnameIfClosed As String
            Get
                Return If(IsInClosedWorkbook, WbFullname, Nothing)
            End Get
        End Property

        Public ReadOnly Property ThreeDLeft As String
            Get
                Return _formulaPart.ThreeDLeft
            End Get
        End Property

        Public ReadOnly Property ThreeDRight As String
            Get
                Return _formulaPart.ThreeDRight
            End Get
        End Property

        Private Shared Function GetSheet(cellSheet As Worksheet, formulaPart As PrecedentFormulaPart) As Worksheet
            Dim address = formulaPart.TextInFormula
            If formulaPart.WbIsClosed OrElse formulaPart.ThreeDRight IsNot Nothing OrElse Not address.Contains("!") Then Return Nothing
            Try
                Dim workbook As Workbook = If(formulaPart.ContainsBookName, cellSheet.Application.Workbooks(formulaPart.Bookname), CType(cellSheet.Parent, Workbook))
                Dim sheetName = address.Substring(0, address.LastIndexOf("!"c)).Trim("'"c)
                sheetName = sheetName.Substring(sheetName.LastIndexOf("]"c) + 1)
                Return CType(workbook.Worksheets(sheetName), Worksheet)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Shared Function TryGetRange(sheet As Worksheet, address As String) As Range
            Try
                Return sheet.Range(address.Substring(address.LastIndexOf("!"c) + 1))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
