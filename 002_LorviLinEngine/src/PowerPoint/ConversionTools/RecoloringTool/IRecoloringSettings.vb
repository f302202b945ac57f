' Defines the recoloring scope, either the selection or the whole presentation, deserialized from
' user settings, and settings that expose this scope with a Changed event.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ConversionTools.RecoloringTool
    <Serializable>
    <SerializedInAttribute("UserSettings", Method.Deserialization)>
    Public Enum RecoloringToolScope
        Selection
        WholePresentation
    End Enum

    Public Interface IRecoloringSettings
        Event Changed()

        Property Scope As RecoloringToolScope
    End Interface
End Namespace
