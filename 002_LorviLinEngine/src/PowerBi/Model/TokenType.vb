' Distinguishes the two kinds of token, Aad and Embed.
Namespace PowerBi.Model
    Public Enum TokenType
        Aad
        Embed
    End Enum
End Namespace
