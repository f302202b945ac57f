' Holds one table row's style as JSON-serializable data and applies it cell by cell. ApplyTo walks
' the row's cells from left to right and works out whether each cell is at the left edge, right
' edge, both edges or neither. It appends vertical border instructions for that position to the
' horizontal ones the caller passes in, then hands the combined list to the cell style picked for
' that column. Only the row's outer left and right edges take styles from OuterBordersStyle; inner
' left edges get an instruction with no style. Equality looks at the border dictionary and
' CellStyle.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
    <Serializable>
    <SerializedIn("TableStyleFileLoader", Method.Json, "In PowerPoint Table Styles files")>
    Public Class RowStyle
        Implements IRowStyle

        <Obsolete("We don't apply row height anymore")>
        Public Property RelativeHeight As Single Implements IRowStyle.RelativeHeight
        ''' <summary>
        ''' ItemConverterType makes each dictionary value deserialize as the concrete BorderStyle
        ''' type behind the IBorderStyle interface.
        ''' </summary>
        <JsonProperty(ItemConverterType:=GetType(JsonTypeConverter(Of BorderStyle)))>
        Public Property OuterBordersStyle As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle) Implements IRowStyle.OuterBordersStyle
        ''' <summary>
        ''' The converter lets the ICellStyle property deserialize as the concrete CellStyle type.
        ''' </summary>
        <JsonConverter(GetType(JsonTypeConverter(Of CellStyle)))>
        Public Property CellStyle As ICellStyle Implements IRowStyle.CellStyle
        Public Property HeaderCellStyle As ICellStyle Implements IRowStyle.HeaderCellStyle

        Public Sub ApplyTo(row As Microsoft.Office.Interop.PowerPoint.Row, horizontalBorderInstructions As IList(Of BorderInstruction)) Implements IRowStyle.ApplyTo
            Dim columnCount As Integer = row.Cells.Count
            ' PowerPoint cell collections are 1-based, so the loop runs from 1 to Count inclusive.
            For i As Integer = 1 To columnCount
                Dim horizontalPosition As CellHorizontalPosition = GetCellHorizontalPosition(i, columnCount)
                Dim verticalBorderInstructions As IList(Of BorderInstruction) = GetVerticalBorderInstructions(horizontalPosition)
                ' The caller's horizontal instructions are reused for every cell, with this cell's
                ' vertical instructions added after them in a new list.
                Dim borderInstructions As List(Of BorderInstruction) = horizontalBorderInstructions.Concat(verticalBorderInstructions).ToList()
                Dim cell As Microsoft.Office.Interop.PowerPoint.Cell = row.Cells(i)
                Dim cellStyleForColumn As ICellStyle = GetCellStyleForColumn(i)

                cellStyleForColumn.ApplyTo(cell, borderInstructions)
            Next
        End Sub

        ''' <summary>
        ''' With 4 columns, column 1 is Left, columns 2 and 3 are Center and column 4 is Right; a
        ''' single column is checked first so that its lone cell becomes LeftAndRight and gets both
        ''' outer edges.
        ''' </summary>
        Private Function GetCellHorizontalPosition(columnIndex As Integer, columnCount As Integer) As CellHorizontalPosition
            If columnCount = 1 Then Return CellHorizontalPosition.LeftAndRight
            If columnIndex = 1 Then Return CellHorizontalPosition.Left
            If columnIndex = columnCount Then Return CellHorizontalPosition.Right
            Return CellHorizontalPosition.Center
        End Function

        ''' <summary>
        ''' Center gets only an unstyled left border; Right gets an unstyled left border and a
        ''' forced right border; Left gets a forced left border; LeftAndRight gets both forced
        ''' sides. No position gets an unstyled right border.
        ''' </summary>
        Private Function GetVerticalBorderInstructions(horizontalPosition As CellHorizontalPosition) As IList(Of BorderInstruction)
            Dim verticalBorderInstructions As New List(Of BorderInstruction)

            If horizontalPosition = CellHorizontalPosition.Center OrElse horizontalPosition = CellHorizontalPosition.Right Then
                verticalBorderInstructions.Add(GetInstructionToIgnore(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft))
            End If

            If horizontalPosition = CellHorizontalPosition.Left OrElse horizontalPosition = CellHorizontalPosition.LeftAndRight Then
                verticalBorderInstructions.Add(GetInstructionToForce(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderLeft))
            End If

            If horizontalPosition = CellHorizontalPosition.Right OrElse horizontalPosition = CellHorizontalPosition.LeftAndRight Then
                verticalBorderInstructions.Add(GetInstructionToForce(Microsoft.Office.Interop.PowerPoint.PpBorderType.ppBorderRight))
            End If

            Return verticalBorderInstructions
        End Function

        Private Function GetInstructionToIgnore(borderType As Microsoft.Office.Interop.PowerPoint.PpBorderType) As BorderInstruction
            Dim instruction As New BorderInstruction(borderType, Nothing)
            Return instruction
        End Function

        Private Function GetInstructionToForce(borderType As Microsoft.Office.Interop.PowerPoint.PpBorderType) As BorderInstruction
            ' The dictionary must exist and hold an entry for this side; the Dictionary indexer
            ' throws KeyNotFoundException for a missing key.
            Dim outerBorderStyle As IBorderStyle = OuterBordersStyle(borderType)
            Dim instruction As New BorderInstruction(borderType, outerBorderStyle)
            Return instruction
        End Function

        ''' <summary>
        ''' The first column uses HeaderCellStyle only when one is set; every other column, and the
        ''' first column when it is Nothing, uses CellStyle.
        ''' </summary>
        Private Function GetCellStyleForColumn(columnIndex As Integer) As ICellStyle
            If columnIndex = 1 AndAlso HeaderCellStyle IsNot Nothing Then Return HeaderCellStyle
            Return CellStyle
        End Function

        ''' <summary>
        ''' Borders are compared pair by pair in dictionary enumeration order through SequenceEqual,
        ''' and CellStyle through Object.Equals, which also handles Nothing on either side.
        ''' </summary>
        Protected Overloads Function Equals(other As RowStyle) As Boolean
            If OuterBordersStyle Is Nothing AndAlso other.OuterBordersStyle IsNot Nothing Then Return False
            If OuterBordersStyle IsNot Nothing AndAlso (other.OuterBordersStyle Is Nothing OrElse Not OuterBordersStyle.SequenceEqual(other.OuterBordersStyle)) Then Return False
            Return Object.Equals(CellStyle, other.CellStyle)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If ReferenceEquals(Me, obj) Then Return True
            ' An exact runtime type match is required, so an instance of a derived type never
            ' equals a plain RowStyle.
            If obj.GetType() IsNot Me.GetType() Then Return False
            Return Equals(DirectCast(obj, RowStyle))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim hashCode As Integer = RelativeHeight.GetHashCode()
            ' Multiplying as Long keeps the product from overflowing, and Mod brings it back into
            ' Integer range before CInt: 10,000,000 × 397 = 3,970,000,000, which becomes
            ' 1,822,516,353 before the Xor.
            If OuterBordersStyle IsNot Nothing Then hashCode = CInt(hashCode * 397L Mod Integer.MaxValue) Xor OuterBordersStyle.GetHashCode()
            If CellStyle IsNot Nothing Then hashCode = CInt(hashCode * 397L Mod Integer.MaxValue) Xor CellStyle.GetHashCode()
            Return hashCode
        End Function

    End Class
End Namespace
