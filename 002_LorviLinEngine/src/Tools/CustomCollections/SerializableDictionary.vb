Imports System.Runtime.Serialization
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace Tools.CustomCollections
    ''' <summary>
    ''' A Dictionary that XmlSerializer can read and write (a plain Dictionary it refuses), so the
    ''' settings files can hold maps. Written as &lt;item&gt;&lt;key&gt;...&lt;/key&gt;&lt;value&gt;...&lt;/value&gt;&lt;/item&gt;.
    ''' </summary>
    <Serializable>
    <XmlRoot("dictionary")>
    Public Class SerializableDictionary(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)
        Implements IXmlSerializable

        Public Sub New()
        End Sub

        Public Sub New(dictionary As IDictionary(Of TKey, TValue))
            MyBase.New(dictionary)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(reader As XmlReader) Implements IXmlSerializable.ReadXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))
            Dim wasEmpty = reader.IsEmptyElement
            reader.Read()
            If wasEmpty Then Return

            While reader.NodeType <> XmlNodeType.EndElement AndAlso Not reader.EOF
                If reader.NodeType <> XmlNodeType.Element Then
                    reader.Read()
                    Continue While
                End If
                reader.ReadStartElement("item")
                reader.ReadStartElement("key")
                Dim key = CType(keySerializer.Deserialize(reader), TKey)
                reader.ReadEndElement()
                reader.ReadStartElement("value")
                Dim value = CType(valueSerializer.Deserialize(reader), TValue)
                reader.ReadEndElement()
                Me(key) = value
                reader.ReadEndElement()
                reader.MoveToContent()
            End While
            reader.ReadEndElement()
        End Sub

        Public Sub WriteXml(writer As XmlWriter) Implements IXmlSerializable.WriteXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))
            For Each pair In Me
                writer.WriteStartElement("item")
                writer.WriteStartElement("key")
                keySerializer.Serialize(writer, pair.Key)
                writer.WriteEndElement()
                writer.WriteStartElement("value")
                valueSerializer.Serialize(writer, pair.Value)
                writer.WriteEndElement()
                writer.WriteEndElement()
            Next
        End Sub
    End Class
End Namespace
