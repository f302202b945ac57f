' Version identifiers for style templates. The first uses "1.0" and later ones plain integer
' strings.
Imports LorviLin.Common.Attributes

Namespace ExcelToolbox.Formatting
    <SerializedIn("StyleLibraryPersistence")>
    Public Class StyleTemplateVersions
        Public Const Version1 As String = "1.0"
        Public Const Version2 As String = "2"
        Public Const Version3 As String = "3"
        Public Const Version4 As String = "4"
    End Class
End Namespace
