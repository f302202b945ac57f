' Serializable width and height pair, marked for JSON exchange with TypeScript code.
Imports LorviLin.Common.Attributes

Namespace PowerBiV2.Model
    <Serializable>
    <SerializedIn("Exchanges with TypeScript", Method.Json)>
    Public Structure PageSize
        Public Property Width As Integer

        Public Property Height As Integer
    End Structure
End Namespace
