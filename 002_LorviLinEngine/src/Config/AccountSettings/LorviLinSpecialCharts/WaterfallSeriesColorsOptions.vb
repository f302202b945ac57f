' Waterfall coloring choices; NotSet is 0, the value an unassigned field holds, and member names
' must stay stable.
Imports LorviLin.Common.Attributes

Namespace Config.AccountSettings.LorviLinSpecialCharts

    <Serializable, SerializedIn("IEffectiveSettings", Method.Serialization, "Also shared with the server, serialized by name so do not rename")>
    Public Enum WaterfallSeriesColorsOptions
        NotSet = 0
        DefaultBehavior = 1
        UniqueColors = 2
    End Enum

End Namespace
