Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports Microsoft.Office.Interop

Namespace ImportExcel.ExportedData
Public Class ExportedWordFieldDetector

    Private Const MaxPageNumbers As Integer = 20
    ''' <summary>
    ''' Page counts cached per DocID for the lifetime of the process, shared by every document and
    ''' never cleared.
    ''' </summary>
    Private Shared ReadOnly DocumentsPageNumbers As New Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Errs towards True: any exception or a document that may crash Word counts as containing
    ''' exported fields.
    ''' </summary>
    Public Shared Function SelectionContainsLorviLinFieldsHack(selection As MsWord.Selection) As Boolean ' Read last line for explanation of "Hack" and not "test"
        Try
            If DocumentMayCrashWord(selection) Then Return True ' the LorviLin Fields wouldn't be there from a previous export if the doc is to complex to compute pages numbers
            'Assumed that : Selection contains links if (and only if) it also contains lorvilin fields (see ExcelLinkOnWord...)containing the "LorviLinExportField"
            Dim selectedFields As List(Of MsWord.Field) = ToolsWord.GetSelectedFields(selection)
            Return selectedFields.Any(Function(field) ExportedWordField.IsLorviLinField(field)) ' The hack is that the link fields IS the export fields
        Catch ex As Exception
            Log.Error("exception while determining if selection contains an excel link, assuming it does", ex)
            Return True
        End Try
    End Function

    Private Shared Function DocumentMayCrashWord(selection As MsWord.Selection) As Boolean
        ' Only Office major versions up to 14 are checked; newer ones always return False.
        If (OfficeVersionHelper.GetMajorVersionNumber() > 14) Then Return False
        ' Crash test only made on Office14 up to now
        Dim doc As MsWord.Document = selection.Document
        Dim docID As Integer = doc.DocID
        Dim docPageNumbers As Integer
        ' A cached count above MaxPageNumbers skips ComputeStatistics; otherwise the count is
        ' recomputed and the cache entry overwritten.
        If DocumentsPageNumbers.TryGetValue(docID, docPageNumbers) AndAlso docPageNumbers > MaxPageNumbers Then
            Return True
        End If
        Dim pagesNumbersEval As Integer = doc.ComputeStatistics(MsWord.WdStatistic.wdStatisticPages)
        DocumentsPageNumbers(docID) = pagesNumbersEval
        If pagesNumbersEval = 2 Then
            ' Even if there is only one page, there are actually two! It seems to be true in every single tested document. Therefore 2 are interpreted as 1
            Return True
        End If
        Return False
    End Function
End Class
End Namespace
