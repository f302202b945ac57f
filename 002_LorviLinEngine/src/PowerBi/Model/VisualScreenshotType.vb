' Names the string values for visual and page screenshots.
Namespace PowerBi.Model
    Friend Structure VisualScreenshotType
        Public Const Visual As String = "visual"
        Public Const Page As String = "page"
    End Structure
End Namespace
