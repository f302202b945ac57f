' Flags enum: toggles combine bitwise, so each new one needs its own power of two; None is zero.
#Region " Imports directives "

Imports LorviLin.Common.Attributes

#End Region

Namespace Config.AccountSettings.Settings

    <Flags>
    <SerializedIn("IEffectiveSettings", Method.Serialization, "Also shared with the server")>
    Public Enum FeatureToggles
        None = 0

        DisableUnpackCheck = 1
    End Enum

End Namespace
