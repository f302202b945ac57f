Imports System.IO
Imports System.IO.Packaging
Imports System.Text

Namespace PowerPoint.Integrator.ThemeFileSelector
    ''' <summary>
    ''' Puts one theme (a theme part's XML, as saved from a presentation) into every Office
    ''' document of a folder and its subfolders: each theme part of a presentation, workbook or
    ''' document takes its content.
    ''' </summary>
    Public NotInheritable Class OpenXmlTheme
        Public Const ThemeContentType As String = "application/vnd.openxmlformats-officedocument.theme+xml"
        Private Shared ReadOnly OfficeExtensions As String() = {".pptx", ".potx", ".xlsx", ".xltx", ".docx", ".dotx"}

        Private Sub New()
        End Sub

        ''' <summary>A report with one line a document: how many theme parts it got, or why it failed.</summary>
        Public Shared Function ReplaceThemeInAllOfficeDocuments(folderPath As String, themeFilePath As String) As String
            Dim report As New StringBuilder()
            Dim theme = File.ReadAllBytes(themeFilePath)
            Dim documents = Directory.EnumerateFiles(folderPath, "*.*", SearchOption.AllDirectories).
                Where(Function(path) OfficeExtensions.Contains(IO.Path.GetExtension(path).ToLowerInvariant()))
            For Each documentPath In documents
                Try
                    report.AppendLine($"{documentPath}: {ReplaceTheme(documentPath, theme)} theme(s) replaced")
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is FileFormatException
                    report.AppendLine($"{documentPath}: failed ({ex.Message})")
                End Try
            Next
            Return report.ToString()
        End Function

        Private Shared Function ReplaceTheme(documentPath As String, theme As Byte()) As Integer
            Dim replaced = 0
            Using document = Package.Open(documentPath, FileMode.Open, FileAccess.ReadWrite)
                For Each part In document.GetParts().Where(Function(p) p.ContentType = ThemeContentType).ToList()
                    Using stream = part.GetStream(FileMode.Create, FileAccess.Write)
                        stream.Write(theme, 0, theme.Length)
                    End Using
                    replaced += 1
                Next
            End Using
            Return replaced
        End Function
    End Class
End Namespace
