' Locates a template's files: a settable folder with read-only paths for the template, an old
' .pptx and a thumbnail, plus listing and creating .potx files. GetTemplatePath builds a path for
' a given file name.
Namespace PowerpointToolbox.Templates
Public Interface ITemplateFileManager
    Property TemplateFolderPath As String
    ReadOnly Property TemplatePath As String
    ReadOnly Property OldPptxTemplatePath As String
    Property HasPotx As Boolean
    ReadOnly Property ThumbNailPath As String
    Function GetPotxFiles() As List(Of IO.FileInfo)
    Sub CreatePotxIfMissing()
    Function GetFilePaths() As IList(Of String)
    Function GetTemplatePath(fileName As String) As String
End Interface
End Namespace
