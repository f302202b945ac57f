' Holds a library's display name and path, set once in the constructor and exposed as read-only
' properties describing a template location.
Namespace PowerPoint.Templates.UI
Public Class LibraryTemplateLocationDescription
    Implements ITemplateLocationDescription

    Public ReadOnly Property TemplateLocationName As String
    Public ReadOnly Property TemplateLocationPath As String

    Public Sub New(libraryName As String, libraryPath As String)
        _TemplateLocationName = libraryName
        _TemplateLocationPath = libraryPath
    End Sub
End Class
End Namespace
