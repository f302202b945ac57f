' Reads a stored formatting item whose concrete kind is unknown. It looks at the JSON object's
' Type string and then deserializes the whole object again as the matching DTO class. Only reading
' is supported. Because CanWrite is False, Json.NET writes these items with its default
' serializer.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports LorviLin.Engine.Excel.MiseEnPage.DTO

Namespace Excel.MiseEnPage.DTO.JsonConverter
    Public Class RngFormatItemConverter
        Inherits Newtonsoft.Json.JsonConverter
        Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
            Throw New NotImplementedException()
        End Sub

        Public Overrides Function CanConvert(objectType As Type) As Boolean
            ' This matches RngFormatItemDTO exactly, not its subclasses, so it applies only where
            ' that base type is declared.
            Return objectType = GetType(RngFormatItemDTO)
        End Function

        Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
            Dim value As JObject = JObject.Load(reader)
            Dim itemType As String = value.Item("Type").Value(Of String)()

            Select Case itemType
                Case "LineStyle"
                    ' Each branch turns the object back into text and parses it with JsonConvert
                    ' using default settings, not with the serializer passed in.
                    Return JsonConvert.DeserializeObject(Of LineStyleDTO)(value.ToString())
                ' This case label must equal the Type text in the JSON exactly, spelling included.
                Case "RngAlignement"
                    Return JsonConvert.DeserializeObject(Of RngAlignmentDTO)(value.ToString())
                Case "RngBorder"
                    Return JsonConvert.DeserializeObject(Of RngBorderItemDTO)(value.ToString())
                Case "RngColumnWidth"
                    Return JsonConvert.DeserializeObject(Of RngColumnWidthDTO)(value.ToString())
                Case "RngFont"
                    Return JsonConvert.DeserializeObject(Of RngFontDTO)(value.ToString())
                Case "RngInterior"
                    Return JsonConvert.DeserializeObject(Of RngInteriorDTO)(value.ToString())
                Case "RngNumFormat"
                    Return JsonConvert.DeserializeObject(Of RngNumFormatDTO)(value.ToString())
                Case "RngRowHeight"
                    Return JsonConvert.DeserializeObject(Of RngRowHeightDTO)(value.ToString())
            End Select
            ' An unrecognized Type value ends here with an ArgumentException.
            Throw New ArgumentException()
        End Function

        Public Overrides ReadOnly Property CanWrite As Boolean = False
    End Class
End Namespace
