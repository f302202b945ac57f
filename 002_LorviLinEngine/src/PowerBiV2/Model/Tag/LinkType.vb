' Link kind that is written to JSON as the strings "visual" and "page", taken from the enum-member
' values by the string enum converter.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.Runtime.Serialization

Namespace PowerBiV2.Model.Tag
    <JsonConverter(GetType(StringEnumConverter))>
    Public Enum LinkType
        <EnumMember(Value:="visual")>
        Visual
        <EnumMember(Value:="page")>
        Page
    End Enum
End Namespace
