' Truncates a name to at most 254 characters and leaves shorter names unchanged, so a
' 300-character name keeps its first 254.
Namespace LibraryV2.Publish.PowerPointPublisher
    Public Class PowerPointCompatibleNameMaker
        Private Const MaxNumberOfCharacters As Integer = 254

        Public Shared Function MakeCompatible(newName As String) As String
            Return newName.Substring(0, Math.Min(newName.Length, MaxNumberOfCharacters))
        End Function
    End Class
End Namespace
