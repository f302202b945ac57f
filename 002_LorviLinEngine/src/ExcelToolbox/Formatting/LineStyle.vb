Namespace ExcelToolbox.Formatting
    ''' <summary>
    ''' A line style of the style library: the fill, the font of the first column and of the other
    ''' columns, the alignment, the borders and the row height given to a whole block of lines.
    ''' Each part may be Nothing, and a part that is Nothing is left as the range has it.
    ''' </summary>
    <Serializable()>
    Public Class LineStyle
        Inherits RngFormatItem

        Public ReadOnly Property Interior As RngFormatItem
        Public ReadOnly Property Font As RngFont
        Public ReadOnly Property FontOtherColumns As RngFont
        Public ReadOnly Property Align As RngAlignment
        Public ReadOnly Property Borders As List(Of RngBorderItem)
        Public ReadOnly Property Name As String
        Public ReadOnly Property SuperTip As String
        Public ReadOnly Property RowHeight As RngRowHeight
        Public ReadOnly Property PictureName As String

        Public Sub New(interior As RngInterior, font As RngFont, fontOtherColumns As RngFont, align As RngAlignment, borders As List(Of RngBorderItem), name As String, superTip As String, rowHeight As RngRowHeight, pictureName As String)
            _Interior = interior
            _Font = font
            _FontOtherColumns = fontOtherColumns
            _Align = align
            _Borders = If(borders, New List(Of RngBorderItem))
            _Name = name
            _SuperTip = superTip
            _RowHeight = rowHeight
            _PictureName = pictureName
        End Sub

        Public Overrides Sub ApplyFormat(rng As Microsoft.Office.Interop.Excel.Range)
            Interior?.ApplyFormat(rng)
            ApplyFonts(rng)
            Align?.ApplyFormat(rng)
            For Each border In Borders.Where(Function(b) b IsNot Nothing)
                border.ApplyFormat(rng)
            Next
            RowHeight?.ApplyFormat(rng)
        End Sub

        ''' <summary>
        ''' Takes off the borders this style drew, so that the next style of a cycle does not keep
        ''' borders it does not have. Fill, fonts, alignment and height are overwritten by the next
        ''' style anyway.
        ''' </summary>
        Public Sub UnApplyFormat(rng As Microsoft.Office.Interop.Excel.Range)
            For Each border In Borders.Where(Function(b) b IsNot Nothing AndAlso Not b.IsNoBorder())
                rng.Borders.Item(border.Index).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
            Next
        End Sub

        Private Sub ApplyFonts(rng As Microsoft.Office.Interop.Excel.Range)
            For Each area As Microsoft.Office.Interop.Excel.Range In rng.Areas
                If FontOtherColumns IsNot Nothing AndAlso area.Columns.Count > 1 Then
                    FontOtherColumns.ApplyFormat(area)
                End If
                Font?.ApplyFormat(area.Columns(1))
            Next
        End Sub

        Public Overrides Function IsAlreadyAppliedToRange(rng As Microsoft.Office.Interop.Excel.Range) As Boolean
            Return Parts(rng).All(Function(applied) applied)
        End Function

        ''' <summary>
        ''' How many parts of this style the range already shows; 0 when any part differs, so that
        ''' only a style the range fully shows is taken as the current step of a cycle, and the
        ''' fullest such style wins.
        ''' </summary>
        Public Function CalculateFormatMatchRating(rng As Microsoft.Office.Interop.Excel.Range) As Integer
            Dim results = Parts(rng).ToList()
            If results.Count = 0 OrElse results.Any(Function(applied) Not applied) Then Return 0
            Return results.Count
        End Function

        Private Iterator Function Parts(rng As Microsoft.Office.Interop.Excel.Range) As IEnumerable(Of Boolean)
            If Interior IsNot Nothing Then Yield Interior.IsAlreadyAppliedToRange(rng)
            If Font IsNot Nothing Then Yield Font.IsAlreadyAppliedToRange(rng.Columns(1))
            If FontOtherColumns IsNot Nothing AndAlso rng.Columns.Count > 1 Then
                Yield FontOtherColumns.IsAlreadyAppliedToRange(rng.Worksheet.Range(rng.Cells(1, 2), rng.Cells(rng.Rows.Count, rng.Columns.Count)))
            End If
            If Align IsNot Nothing Then Yield Align.IsAlreadyAppliedToRange(rng)
            For Each border In Borders.Where(Function(b) b IsNot Nothing)
                Yield border.IsAlreadyAppliedToRange(rng)
            Next
            If RowHeight IsNot Nothing Then Yield RowHeight.IsAlreadyAppliedToRange(rng)
        End Function

        Friend Overrides Function IsEqualTo(item As RngFormatItem) As Boolean
            Dim other = TryCast(item, LineStyle)
            If other Is Nothing Then Return False
            Return SameItem(Interior, other.Interior) AndAlso SameItem(Font, other.Font) AndAlso
                SameItem(FontOtherColumns, other.FontOtherColumns) AndAlso SameItem(Align, other.Align) AndAlso
                SameItem(RowHeight, other.RowHeight) AndAlso Borders.Count = other.Borders.Count AndAlso
                Borders.Zip(other.Borders, Function(first, second) SameItem(first, second)).All(Function(same) same)
        End Function

        Private Shared Function SameItem(first As RngFormatItem, second As RngFormatItem) As Boolean
            If first Is Nothing Then Return second Is Nothing
            Return first.IsEqualTo(second)
        End Function

    End Class
End Namespace
