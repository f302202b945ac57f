' Distinguishes the Aad and Embed token kinds within this model namespace.
Namespace PowerBiV2.Model
    Public Enum TokenType
        Aad
        Embed
    End Enum
End Namespace
