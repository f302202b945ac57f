' Margin modes for arranging shapes. Each member pins its XML name to a digit, so stored user
' settings keep their mapping even if members are renamed or reordered.
Imports System.Xml.Serialization
Imports LorviLin.Common.Attributes

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
    <Serializable, SerializedIn("UserSettings", Method.Replace, "Do not change the XmlEnum values")>
    Public Enum ArrangeMarginModes
        <XmlEnum("0")> MarginsAuto
        <XmlEnum("1")> MarginsNone
        <XmlEnum("2")> MarginsText
    End Enum
End Namespace
