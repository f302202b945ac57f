' Serializable description of a whole table style: header, even, odd and last row styles, a
' background fill, an Id and a thumbnail string. ApplyTo stamps the shape with the Id tag, fills
' the background, then walks every row. For each row it chooses a row type from the row's
' position, a style from that type and the row's parity, and border instructions for the top
' border of standard rows, plus the bottom border of the row before the last. Equality and hashing
' cover the four row styles and the thumbnail, but not the Id or background fill.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Serialization

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<Serializable>
<SerializedIn("TableStyleFileLoader", Method.Deserialize, "In PowerPoint Table Styles files")>
Public Class TableStyleDTO
    Inherits ConfigurationVersionDTO
    Implements ITableStyleDTO

    ''' <summary>
    ''' Tag name under which ApplyTo records the Id of the style last applied to a shape.
    ''' </summary>
    Public Const StyleApplied As String = "StyleApplied"

    ''' <summary>
    ''' Shared instances with a Nothing value, passed to row styles as the top or bottom border
    ''' instructions for standard rows. Every DTO hands out these same two objects.
    ''' </summary>
    Public Shared IgnoreBottomBorder As New BorderInstruction(PpBorderType.ppBorderBottom, Nothing)
    Public Shared IgnoreTopBorder As New BorderInstruction(PpBorderType.ppBorderTop, Nothing)

    <JsonConverter(GetType(JsonTypeConverter(Of Guid)))>
    Public Property Id As Guid

    <JsonConverter(GetType(JsonTypeConverter(Of RowStyle)))>
    Public Property HeaderRowStyle As IRowStyle Implements ITableStyleDTO.HeaderRowStyle

    ''' <summary>
    ''' Reading returns the even style. Writing fills only whichever of the even and odd styles is
    ''' still Nothing, so explicitly set even and odd values take precedence.
    ''' </summary>
    <JsonConverter(GetType(JsonTypeConverter(Of RowStyle)))>
    <Obsolete>
    Public Property StandardRowStyle As IRowStyle
        Get
            Return StandardEvenRowStyle
        End Get
        Set
            If StandardEvenRowStyle Is Nothing Then StandardEvenRowStyle = Value
            If StandardOddRowStyle Is Nothing Then StandardOddRowStyle = Value
        End Set
    End Property

    <JsonConverter(GetType(JsonTypeConverter(Of RowStyle)))>
    Public Property StandardEvenRowStyle As IRowStyle Implements ITableStyleDTO.StandardEvenRowStyle
    <JsonConverter(GetType(JsonTypeConverter(Of RowStyle)))>
    Public Property StandardOddRowStyle As IRowStyle Implements ITableStyleDTO.StandardOddRowStyle
    <JsonConverter(GetType(JsonTypeConverter(Of RowStyle)))>
    Public Property LastRowStyle As IRowStyle Implements ITableStyleDTO.LastRowStyle
    <JsonConverter(GetType(JsonTypeConverter(Of FillStyle)))>
    Public Property BackgroundFill As IFillStyle

    Public Property Thumbnail As String Implements ITableStyleDTO.Thumbnail

    ''' <summary>
    ''' Newtonsoft.Json uses this constructor to rebuild the DTO. An omitted or default id is
    ''' replaced by Guid.NewGuid(), so each instance gets its own Id unless one is supplied.
    ''' </summary>
    <JsonConstructor>
    Public Sub New(
            headerRowStyle As IRowStyle,
            standardEvenRowStyle As IRowStyle,
            standardOddRowStyle As IRowStyle,
            lastRowStyle As IRowStyle,
            backgroundFill As IFillStyle,
            Optional id As Guid = Nothing)

        Me.HeaderRowStyle = headerRowStyle
        Me.StandardEvenRowStyle = standardEvenRowStyle
        Me.StandardOddRowStyle = standardOddRowStyle
        Me.LastRowStyle = lastRowStyle
        Me.BackgroundFill = backgroundFill
        Me.Id = If(id = Nothing, Guid.NewGuid(), id)
    End Sub

    Public Sub ApplyTo(shape As Shape) Implements ITableStyleDTO.ApplyTo
        Dim pptTable = shape.Table
        Dim rowCount = pptTable.Rows.Count

        ' Deleting first clears any earlier value before the tag is written with this Id.
        shape.Tags.Delete(StyleApplied)
        shape.Tags.Add(StyleApplied, Id.ToString())

        ' A Nothing BackgroundFill leaves the table background as it is.
        BackgroundFill?.ApplyTo(pptTable.Background.Fill)

        ' PowerPoint rows are 1-based, and each row gets its style and border instructions
        ' independently.
        For rowIndex = 1 To rowCount
            Dim rowType = GetRowType(rowIndex, rowCount)
            Dim currentRowStyle = GetRowStyle(rowType, rowIndex)
            Dim horizontalBorderInstructions = GetHorizontalBorderInstructions(rowType)
            Dim tableRow = pptTable.Rows(rowIndex)
            currentRowStyle.ApplyTo(tableRow, horizontalBorderInstructions)
        Next
    End Sub

    ''' <summary>
    ''' Example with 5 rows: row 1 is HeaderRow, rows 2 and 3 are StandardRow, row 4 is
    ''' LastStandardRow and row 5 is LastRow. With 2 rows, row 2 is neither LastRow (which needs
    ''' more than 2 rows) nor the count minus 1, so it is StandardRow. With 3 rows, row 2 is
    ''' LastStandardRow and row 3 is LastRow.
    ''' </summary>
    Private Function GetRowType(rowIndex As Integer, rowCount As Integer) As TableRowType
        If rowIndex = 1 Then
            Return TableRowType.HeaderRow
        End If
        If rowCount > 2 AndAlso rowIndex = rowCount Then
            Return TableRowType.LastRow
        End If
        If rowIndex = rowCount - 1 Then
            Return TableRowType.LastStandardRow
        End If
        Return TableRowType.StandardRow
    End Function

    Private Function GetRowStyle(rowType As TableRowType, rowIndex As Integer) As IRowStyle
        If rowType = TableRowType.HeaderRow Then
            Return HeaderRowStyle
        End If
        If rowType = TableRowType.LastRow Then
            Return LastRowStyle
        End If
        ' Standard rows alternate by absolute row index, with the header counted as row 1. So row
        ' 2 takes the even style and row 3 the odd one.
        If rowIndex Mod 2 = 0 Then
            Return StandardEvenRowStyle
        End If

        Return StandardOddRowStyle
    End Function

    ''' <summary>
    ''' Header and last rows get no instructions. Standard rows get the top instruction, and the row
    ''' just before the last gets both top and bottom.
    ''' </summary>
    Private Function GetHorizontalBorderInstructions(rowType As TableRowType) As IList(Of BorderInstruction)
        Dim borderInstructions As New List(Of BorderInstruction)
        If rowType = TableRowType.StandardRow OrElse rowType = TableRowType.LastStandardRow Then
            borderInstructions.Add(IgnoreTopBorder)
        End If
        If rowType = TableRowType.LastStandardRow Then
            borderInstructions.Add(IgnoreBottomBorder)
        End If
        Return borderInstructions
    End Function


    ''' <summary>
    ''' Id and BackgroundFill are not compared, so two DTOs with different Ids can still be equal.
    ''' </summary>
    Protected Overloads Function Equals(other As TableStyleDTO) As Boolean
        Return Object.Equals(HeaderRowStyle, other.HeaderRowStyle) AndAlso
               Object.Equals(StandardEvenRowStyle, other.StandardEvenRowStyle) AndAlso
               Object.Equals(StandardOddRowStyle, other.StandardOddRowStyle) AndAlso
               Object.Equals(LastRowStyle, other.LastRowStyle) AndAlso
               String.Equals(Thumbnail, other.Thumbnail)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        If Object.ReferenceEquals(Me, obj) Then
            Return True
        End If

        ' MyBase.GetType() returns the same runtime type as Me.GetType(), so this is an exact type
        ' match.
        If obj.GetType() IsNot MyBase.GetType() Then
            Return False
        End If

        Return Equals(DirectCast(obj, TableStyleDTO))
    End Function

    ''' <summary>
    ''' Mixes each non-null member in the same order as Equals. Each step multiplies by 397 as a
    ''' Long, reduces modulo Integer.MaxValue so CInt cannot overflow, then applies Xor. The first
    ''' non-null member's hash passes through unchanged, since 0 times 397 is 0.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim hashCode = 0
        If HeaderRowStyle IsNot Nothing Then
            hashCode = CInt((hashCode * 397L) Mod Integer.MaxValue) Xor HeaderRowStyle.GetHashCode()
        End If

        If StandardEvenRowStyle IsNot Nothing Then
            hashCode = CInt((hashCode * 397L) Mod Integer.MaxValue) Xor StandardEvenRowStyle.GetHashCode()
        End If

        If StandardOddRowStyle IsNot Nothing Then
            hashCode = CInt((hashCode * 397L) Mod Integer.MaxValue) Xor StandardOddRowStyle.GetHashCode()
        End If

        If LastRowStyle IsNot Nothing Then
            hashCode = CInt((hashCode * 397L) Mod Integer.MaxValue) Xor LastRowStyle.GetHashCode()
        End If
        If Thumbnail IsNot Nothing Then
            hashCode = CInt((hashCode * 397L) Mod Integer.MaxValue) Xor Thumbnail.GetHashCode()
        End If

        Return hashCode
    End Function

End Class
End Namespace
