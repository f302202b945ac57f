' Generic converter that reads a value by deserializing it as T and writes it through the
' serializer's normal handling. It only works when attached to a property by attribute.
Namespace PowerPoint.ShapeManipulation.TableStyles
    Public Class JsonTypeConverter(Of T)
        Inherits Newtonsoft.Json.JsonConverter

        Public Overrides Function CanConvert(objectType As Type) As Boolean
            ' CanConvert always throws, so adding this converter to a serializer's converter list
            ' fails at the first type check.
            Dim message = $"This converter should be applied directly with [JsonProperty(ItemConverterType = TypeOf(JsonTypeConverter<{GetType(T)}>))] or [JsonProperty(TypeOf(JsonTypeConverter<{GetType(T)}>))]"
            Throw New NotImplementedException(message)
        End Function
        Public Overrides Sub WriteJson(writer As Newtonsoft.Json.JsonWriter, value As Object, serializer As Newtonsoft.Json.JsonSerializer)
            serializer.Serialize(writer, value)
        End Sub

        Public Overrides Function ReadJson(reader As Newtonsoft.Json.JsonReader, objectType As Type, existingValue As Object, serializer As Newtonsoft.Json.JsonSerializer) As Object
            Return serializer.Deserialize(Of T)(reader)
        End Function
    End Class
End Namespace
