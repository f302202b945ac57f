' Stores a single column width as an immutable RngFormatItemDTO and turns it back into an
' ExcelToolbox RngColumnWidth. CreateFrom copies the width out, and ToRngFormatItem builds a new
' RngColumnWidth from it.
Imports Newtonsoft.Json

Namespace Excel.MiseEnPage.DTO
    <Common.Attributes.SerializedIn("StyleLibraryPersistence", Common.Attributes.Method.Json, "")>
    <Serializable>
    <Newtonsoft.Json.JsonConverter(GetType(JsonConverter.NoConverter))>
    Public Class RngColumnWidthDTO
        Inherits RngFormatItemDTO

        ''' <summary>
        ''' Stored as a raw Double and copied unchanged in both directions, with no check on zero or
        ''' negative values.
        ''' </summary>
        Public ReadOnly Property MyColumnWidth As Double
        Public Overrides ReadOnly Property Type As RngFormatItemType = RngFormatItemType.RngColumnWidth

        <JsonConstructor>
        Public Sub New(myColumnWidth As Double)
            Me.MyColumnWidth = myColumnWidth
        End Sub

        Public Overrides Function ToRngFormatItem() As ExcelToolbox.Formatting.RngFormatItem
            Return New ExcelToolbox.Formatting.RngColumnWidth(Me.MyColumnWidth)
        End Function

        ''' <summary>
        ''' A null source returns Nothing, so a missing width is persisted as absent rather than as
        ''' zero.
        ''' </summary>
        Public Shared Function CreateFrom(rngColumnWidth As ExcelToolbox.Formatting.RngColumnWidth) As RngColumnWidthDTO
            If rngColumnWidth Is Nothing Then Return Nothing
            Return New RngColumnWidthDTO(rngColumnWidth.MyColumnWidth)
        End Function
    End Class
End Namespace
