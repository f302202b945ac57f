' Keeps a range's number format as two strings, a custom format and a custom value, and converts
' it to and from RngNumFormat for JSON persistence.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Excel.MiseEnPage.DTO.JsonConverter

Namespace Excel.MiseEnPage.DTO
<Serializable()>
<JsonConverter(GetType(NoConverter))>
<SerializedIn("StyleLibraryPersistence", Method.Json, "")>
Public Class RngNumFormatDTO
    Inherits RngFormatItemDTO
    Public ReadOnly Property CustomFormat As String
    Public ReadOnly Property CustomValue As String

    ''' <summary>
    ''' Json.NET binds customFormat and customValue by parameter name. Either may be Nothing and is
    ''' passed on unchanged.
    ''' </summary>
    <JsonConstructor()>
    Public Sub New(customFormat As String, customValue As String)
        _CustomFormat = customFormat
        _CustomValue = customValue
    End Sub

    Public Overrides Function ToRngFormatItem() As RngFormatItem
        Return New RngNumFormat(CustomFormat, CustomValue)
    End Function

    ''' <summary>
    ''' A Nothing input gives Nothing; otherwise both strings are copied as they are.
    ''' </summary>
    Public Shared Function CreateFrom(rngFormatItem As RngNumFormat) As RngNumFormatDTO
        If rngFormatItem Is Nothing Then
            Return Nothing
        End If
        Return New RngNumFormatDTO(rngFormatItem.CustomFormat, rngFormatItem.CustomValue)
    End Function

    Public Overrides ReadOnly Property Type As RngFormatItemType = RngFormatItemType.RngNumFormat
End Class
End Namespace
