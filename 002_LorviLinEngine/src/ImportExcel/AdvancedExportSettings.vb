' Pairs an export destination with export options for user settings; the XmlElement names Item1
' and Item2 fix the XML element names independently of the property names.
Imports System.Xml.Serialization
Imports LorviLin.Common.Attributes

Namespace ImportExcel
<Serializable>
<SerializedIn("UserSettings", Method.bin)>
Public Class AdvancedExportSettings
    <XmlElement("Item1")>
    Public Property Destination As ExportDestination

    <XmlElement("Item2")>
    Public Property Options As ExportOptions

    Public Sub New()
    End Sub

    Public Sub New(destination As ExportDestination, options As ExportOptions)
        Me.Destination = destination
        Me.Options = options
    End Sub

End Class
End Namespace
