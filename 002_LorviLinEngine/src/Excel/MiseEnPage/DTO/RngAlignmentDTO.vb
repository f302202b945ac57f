' Stores a range alignment setting as an immutable RngFormatItemDTO subclass and converts it to
' and from an ExcelToolbox RngAlignment. CreateFrom copies the five alignment values out of a live
' RngAlignment, and the JSON constructor restores them from storage. ToRngFormatItem, through
' ToRngAlignment, rebuilds a new RngAlignment to satisfy the base-class contract.
Imports Newtonsoft.Json

Namespace Excel.MiseEnPage.DTO
    <Common.Attributes.SerializedIn("StyleLibraryPersistence", Common.Attributes.Method.Json, "")>
    <Serializable>
    <Newtonsoft.Json.JsonConverter(GetType(JsonConverter.NoConverter))>
    Public Class RngAlignmentDTO
        Inherits RngFormatItemDTO

        ''' <summary>
        ''' StringEnumConverter writes the Excel enum by member name rather than by number, and it
        ''' can read either form back.
        ''' </summary>
        <Newtonsoft.Json.JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property AlignmentFirstColumns As Microsoft.Office.Interop.Excel.XlHAlign
        <Newtonsoft.Json.JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property AlignmentOtherColumns As Microsoft.Office.Interop.Excel.XlHAlign
        ''' <summary>
        ''' Indents are stored as plain integers with no bounds applied here: one value for the
        ''' first column and one shared by all remaining columns.
        ''' </summary>
        Public ReadOnly Property IndentFirstColumn As Integer
        Public ReadOnly Property IndentOtherColumns As Integer
        <Newtonsoft.Json.JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property VerticalAlign As Microsoft.Office.Interop.Excel.XlVAlign
        ''' <summary>
        ''' The initializer sets this value, not the constructor, so every instance reports
        ''' RngAlignement whatever JSON it was read from.
        ''' </summary>
        Public Overrides ReadOnly Property Type As RngFormatItemType = RngFormatItemType.RngAlignement

        <JsonConstructor>
        Public Sub New(alignmentFirstColumns As Microsoft.Office.Interop.Excel.XlHAlign, alignmentOtherColumns As Microsoft.Office.Interop.Excel.XlHAlign, indentFirstColumn As Integer, indentOtherColumns As Integer, verticalAlign As Microsoft.Office.Interop.Excel.XlVAlign)
            Me.AlignmentFirstColumns = alignmentFirstColumns
            Me.AlignmentOtherColumns = alignmentOtherColumns
            Me.IndentFirstColumn = indentFirstColumn
            Me.IndentOtherColumns = indentOtherColumns
            Me.VerticalAlign = verticalAlign
        End Sub


        ''' <summary>
        ''' Delegates to ToRngAlignment, so the base-class entry point and the typed one produce the
        ''' same result.
        ''' </summary>
        Public Overrides Function ToRngFormatItem() As ExcelToolbox.Formatting.RngFormatItem
            Return Me.ToRngAlignment()
        End Function

        Friend Function ToRngAlignment() As ExcelToolbox.Formatting.RngAlignment
            Return New ExcelToolbox.Formatting.RngAlignment(Me.AlignmentFirstColumns, Me.AlignmentOtherColumns, Me.IndentFirstColumn, Me.IndentOtherColumns, Me.VerticalAlign)
        End Function

        ''' <summary>
        ''' Friend, like ToRngAlignment, so only code in this assembly converts alignments; a null
        ''' source returns Nothing.
        ''' </summary>
        Friend Shared Function CreateFrom(rngAlignment As ExcelToolbox.Formatting.RngAlignment) As RngAlignmentDTO
            If rngAlignment Is Nothing Then Return Nothing
            Return New RngAlignmentDTO(rngAlignment.AlignmentFirstColumns, rngAlignment.AlignmentOtherColumns, rngAlignment.IndentFirstColumn, rngAlignment.IndentOtherColumns, rngAlignment.VerticalAlign)
        End Function
    End Class
End Namespace
