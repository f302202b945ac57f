' Holds a page width and height as whole numbers, serialized for exchanges with TypeScript.
Namespace PowerBi.Model
    <Serializable>
    <Common.Attributes.LegacyAttribute()>
    <Common.Attributes.SerializedInAttribute("Exchanges with TypeScript", Common.Attributes.Method.Serialization)>
    Friend Structure PageSize
        Public Width As Integer
        Public Height As Integer
    End Structure
End Namespace
