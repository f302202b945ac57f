Imports LorviLin.Common.Logging

Namespace ExcelToolbox.Modeling.SmartTrack
''' <summary>
''' Class in charge of giving nodes of 3d ref precedents.
''' </summary>
Friend Class ThreeDNodeProvider

    ''' <summary>
    ''' Expands a 3D reference such as Sheet1:Sheet3!A1 into one node per worksheet from the first
    ''' bounding sheet to the last. Returns an empty list when the referenced workbook is not open.
    ''' </summary>
    Public Shared Function GetNodes(ByVal precedent As Tools.Excel.FormulaAnalysis.Precedent, ByVal parent As INode) As List(Of INode)
        Dim firstSheetName = precedent.ThreeDLeft
        Dim lastSheetName = precedent.ThreeDRight

        Dim workbook = GetWorkbook(precedent)
        If workbook Is Nothing Then Return New List(Of INode)

        Return Get3DNodes(precedent, workbook, firstSheetName, lastSheetName, parent)
    End Function

    Private Shared Function GetSheetIndex(ByVal sheets As Microsoft.Office.Interop.Excel.Sheets, ByVal sheetName As String) As Integer
        ' Formula text doubles embedded apostrophes, so undoing that gives the real tab name, e.g.
        ' Q1''s becomes Q1's.
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = sheets(sheetName.Replace("''", "'"))
        Return sheet.Index
    End Function

    Private Shared Function Get3DNodes(ByVal precedent As Tools.Excel.FormulaAnalysis.Precedent, ByVal workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal firstSheetName As String, ByVal lastSheetName As String, ByVal parent As INode) As List(Of INode)
        'This is an optimization instead of comparing the sheets with their names (comparison of strings is very costly),
        'Let's store the sheets indexes and compare numbers
        Dim nodes As New List(Of INode)
        Dim sheets = workbook.Sheets
        Dim firstSheetIndex = GetSheetIndex(sheets, firstSheetName)
        Dim lastSheetIndex = GetSheetIndex(sheets, lastSheetName)
        ' The span is decided by tab position, not by name. Chart sheets fail the cast and are
        ' skipped. If the first sheet sits after the last, nothing matches and the list is empty.
        For Each vbaSheet In sheets
            Dim sheet = TryCast(vbaSheet, Microsoft.Office.Interop.Excel.Worksheet)
            If sheet IsNot Nothing AndAlso
                    sheet.Index >= firstSheetIndex AndAlso
                    sheet.Index <= lastSheetIndex Then

                Dim range = GetRangeInSheetFrom3D(precedent, firstSheetName, lastSheetName, sheet)
                nodes.Add(New ThreeDRangeNode(range, parent, precedent))
            End If
        Next
        Return nodes
    End Function

    Private Shared Function GetRangeInSheetFrom3D(precedent As Tools.Excel.FormulaAnalysis.Precedent,
                                           firstSheetName As String,
                                           lastSheetName As String,
                                           sheet As Microsoft.Office.Interop.Excel.Worksheet) As Microsoft.Office.Interop.Excel.Range
        ' This "First:Last" text is swapped for the single sheet name, e.g. Sheet1:Sheet3!A1 read
        ' on Sheet2 becomes 'Sheet2'!A1.
        Dim oldThreeDCombination As String = String.Format("{0}:{1}", firstSheetName, lastSheetName)

        Dim area As String
        ' TextInFormula must be non-empty, since its first character is read.
        If precedent.TextInFormula.Chars(0) <> "'" Then
            'When the 3d ref rule is applied to qm sheet names. Ex: =Sheet1:Sheet2!A1
            area = precedent.TextInFormula.Replace(oldThreeDCombination, "'" + sheet.Name.Replace("'", "''") + "'")
        Else
            'When 3d ref rule is applied to sheets with weird, large names. Ex: ='Xyz abc abc'1:'Xyz abc abc'2!A1
            area = precedent.TextInFormula.Replace(oldThreeDCombination, sheet.Name.Replace("'", "''"))
        End If

        '_Worksheet.Range is interesting because it will work with invalid formula (e.g. Values in$B$2).
        'App.ConvertFormula() just raises an exception when the formula is not valid, because it needs to read the context to change "," by ";" and similar things.
        Dim range As Microsoft.Office.Interop.Excel.Range = sheet.Range(area, Reflection.Missing.Value)
        Return range
    End Function

    Private Shared Function GetWorkbook(ByVal precedent As Tools.Excel.FormulaAnalysis.Precedent) As Microsoft.Office.Interop.Excel.Workbook
        Dim bookName As String = precedent.WbFullname
        If String.IsNullOrEmpty(bookName) Then
            ' No workbook name means the reference points into the workbook holding the formula's
            ' sheet.
            Return precedent.ParentWorksheet.Parent
        Else
            Return GetBookFromName(bookName, precedent.ParentWorksheet.Application)
        End If
    End Function

    Private Shared Function GetBookFromName(ByVal bookName As String, ByVal app As Microsoft.Office.Interop.Excel.Application) As Microsoft.Office.Interop.Excel.Workbook
        Try
            ' Indexing by a name that no open workbook has throws. The error is logged and Nothing
            ' is returned, which the caller turns into no nodes.
            Return app.Workbooks(bookName)
        Catch ex As Exception
            Log.Error("Book " & bookName & " not found when looking for 3d ref precedents", ex)
        End Try
        Return Nothing
    End Function
End Class
End Namespace
