Imports Newtonsoft.Json
Imports LorviLin.Common.SharePoint.DocumentLibrary

Namespace LibraryV2.LibraryRoots
    ''' <summary>
    ''' Reads a library root's PathType from settings JSON written as the member's name (any case)
    ''' or as its number; a value no member has reads as SharePoint, the default of a root whose type
    ''' is missing. Writes the member's name.
    ''' </summary>
    Public Class PathTypeJsonConverter
        Inherits JsonConverter

        Public Overrides Function CanConvert(objectType As Type) As Boolean
            Return objectType = GetType(PathType) OrElse objectType = GetType(PathType?)
        End Function

        Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
            Select Case reader.TokenType
                Case JsonToken.Integer
                    Dim number = Convert.ToInt32(reader.Value)
                    If [Enum].IsDefined(GetType(PathType), number) Then Return CType(number, PathType)
                Case JsonToken.String
                    Dim parsed As PathType
                    If [Enum].TryParse(CStr(reader.Value), True, parsed) AndAlso [Enum].IsDefined(GetType(PathType), parsed) Then Return parsed
                Case JsonToken.Null
                    If objectType = GetType(PathType?) Then Return Nothing
            End Select
            Return PathType.SharePoint
        End Function

        Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
            writer.WriteValue(value.ToString())
        End Sub
    End Class
End Namespace
