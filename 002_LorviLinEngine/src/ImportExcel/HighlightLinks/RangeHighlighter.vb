Imports Microsoft.Office.Interop.Excel

Namespace ImportExcel.HighlightLinks
    ''' <summary>
    ''' Frames the ranges of a worksheet that were exported: each export is recorded in a name of
    ''' the sheet whose name holds the export ID.
    ''' </summary>
    Public Class RangeHighlighter
        Private ReadOnly _worksheet As Worksheet

        Public Sub New(worksheet As Worksheet)
            _worksheet = worksheet
        End Sub

        ''' <summary>Frames each exported range of the sheet; returns how many.</summary>
        Public Function Show() As Integer
            If _worksheet Is Nothing Then Return 0
            Dim pictures = DirectCast(_worksheet.Pictures(), Pictures)
            Dim count = 0
            For Each name As Name In ExportNames()
                Dim range As Range
                Try
                    range = name.RefersToRange
                Catch
                    ' A name whose cells were deleted refers to nothing.
                    Continue For
                End Try
                LinkHighlight.DrawHighlight(_worksheet.Shapes, pictures, CSng(range.Left), CSng(range.Top), CSng(range.Width), CSng(range.Height))
                count += 1
            Next
            Return count
        End Function

        Public Function Hide() As Boolean
            If _worksheet Is Nothing Then Return True
            Return LinkHighlight.DeleteHighlights(_worksheet.Shapes.Cast(Of Shape)())
        End Function

        Private Function ExportNames() As IEnumerable(Of Name)
            Return _worksheet.Names.Cast(Of Name)().Concat(
                CType(_worksheet.Parent, Workbook).Names.Cast(Of Name)().Where(Function(n) TypeOf n.Parent Is Worksheet AndAlso n.Parent Is _worksheet)) _
                .Where(Function(n) ExportID.StringIsId(n.Name)).Distinct()
        End Function
    End Class
End Namespace
