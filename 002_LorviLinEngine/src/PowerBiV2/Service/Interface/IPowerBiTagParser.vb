' Parses a tag string into a tag value together with a status of success, incompatible or failed.
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag

Namespace PowerBiV2.Service.Interface
    Public Interface IPowerBiTagParser
        Function TryParseTag(tag As String) As (status As Status, value As PowerBiTag)

        Enum Status
            Success
            Incompatible
            Failed
        End Enum
    End Interface
End Namespace
