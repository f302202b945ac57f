' Choices for intermediary chart data: a hidden sheet or a user prompt; NotSet (0) means none.
Imports LorviLin.Common.Attributes

Namespace Config.LorviLinSpecialCharts

    <Serializable, SerializedIn("IEffectiveSettings", Method.Serialization, "Also shared with the server")>
    Public Enum SpecialChartIntermediaryDataOptions
        NotSet = 0
        HiddenSheet = 1
        PromptUser = 2
    End Enum

End Namespace
