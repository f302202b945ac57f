' Round-trips objects through UTF-8 XML with DataContractSerializer and strips characters that are
' not allowed in XML 1.0 text.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace Tools.Serialization
    Public Class SerializationHelper
        Public Shared Function FromXml(Of T)(xml As String) As T
            Using stream As New MemoryStream(Encoding.UTF8.GetBytes(xml))
                Dim reader As XmlDictionaryReader = XmlDictionaryReader.CreateTextReader(
                    stream, Encoding.UTF8, New XmlDictionaryReaderQuotas(), Nothing)
                Dim deserializer = New DataContractSerializer(GetType(T))
                Return CType(deserializer.ReadObject(reader), T)
            End Using
        End Function

        Public Shared Function ToXml(Of T)(obj As T) As String
            Using stream As New MemoryStream()
                ' The serializer uses the declared type T, so derived runtime types must be known
                ' to the data contract.
                Dim serialiser As New DataContractSerializer(GetType(T))
                serialiser.WriteObject(stream, obj)
                Return Encoding.UTF8.GetString(stream.ToArray())
            End Using
        End Function

        Public Shared Function RemoveIllegalChars(str As String) As String
            ' Keeps tab, LF, CR, the allowed ranges and correctly paired surrogates. It removes
            ' other control characters, a high surrogate that is not followed by a low surrogate,
            ' and a low surrogate that is not preceded by a high one. Example: "a" + ChrW(1) + "b"
            ' becomes "ab".
            Return Regex.Replace(str, "[^\x09\x0A\x0D\x20-\uD7FF\uE000-\uFFFD\uD800-\uDFFF]|[\uD800-\uDBFF](?![\uDC00-\uDFFF])|(?<![\uD800-\uDBFF])[\uDC00-\uDFFF]", "")
        End Function
    End Class
End Namespace
