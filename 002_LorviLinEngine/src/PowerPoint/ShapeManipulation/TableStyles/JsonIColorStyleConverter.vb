' Newtonsoft.Json converter that reads a JSON object into one of two concrete IColorStyle types.
' It picks ThemeColorStyle when the ThemeColorIndex value is present and RgbColorStyle otherwise.
' Writing emits the value as a plain JObject.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles
    Public Class JsonIColorStyleConverter
        Inherits Newtonsoft.Json.JsonConverter

        Public Overrides Function ReadJson(reader As Newtonsoft.Json.JsonReader, objectType As Type, existingValue As Object, serializer As Newtonsoft.Json.JsonSerializer) As Object
            If reader.TokenType = Newtonsoft.Json.JsonToken.Null Then
                Return Nothing
            End If

            Dim jo = Newtonsoft.Json.Linq.JObject.Load(reader)

            ' A missing ThemeColorIndex key and an empty value both fall through to the RGB
            ' branch.
            If Not String.IsNullOrEmpty(CType(jo("ThemeColorIndex"), String)) Then
                Return jo.ToObject(GetType(ThemeColorStyle))
            Else
                Return jo.ToObject(GetType(RgbColorStyle))
            End If
        End Function

        Public Overrides Sub WriteJson(writer As Newtonsoft.Json.JsonWriter, value As Object, serializer As Newtonsoft.Json.JsonSerializer)
            Newtonsoft.Json.Linq.JObject.FromObject(value).WriteTo(writer)
        End Sub

        Public Overrides Function CanConvert(objectType As Type) As Boolean
            Return objectType Is GetType(IColorStyle)
        End Function
    End Class
End Namespace
