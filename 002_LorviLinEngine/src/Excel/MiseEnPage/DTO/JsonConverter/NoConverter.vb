' A converter that handles nothing: CanConvert, CanRead and CanWrite all return False. As a
' result, Json.NET keeps its default serialization for any type that names this converter in an
' attribute.
Imports Newtonsoft.Json

Namespace Excel.MiseEnPage.DTO.JsonConverter
    Public Class NoConverter
        Inherits Newtonsoft.Json.JsonConverter
        ''' <summary>
        ''' Json.NET does not call this while CanWrite and CanRead stay False; the throws only
        ''' matter if those flags change.
        ''' </summary>
        Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
            Throw New NotImplementedException()
        End Sub

        Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
            Throw New NotImplementedException()

        End Function

        Public Overrides ReadOnly Property CanWrite As Boolean = False

        Public Overrides ReadOnly Property CanRead As Boolean = False

        Public Overrides Function CanConvert(objectType As Type) As Boolean
            Return False
        End Function
    End Class
End Namespace
