Imports System.IO
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Config

Namespace PowerpointToolbox.Templates

    ''' <summary>
    ''' File work behind the template list: the templates folder, template ids and folders, and the
    ''' template files written from presentations.
    ''' </summary>
    Public NotInheritable Class TemplateListHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Nothing when the templates folder does not exist.
        ''' </summary>
        Public Shared Function GetTemplatesFolder() As DirectoryInfo
            Dim folder As New DirectoryInfo(FileSystem.PowerPointTemplates(True))
            Return If(folder.Exists, folder, Nothing)
        End Function

        ''' <summary>
        ''' The name with the characters a folder name cannot hold left out and spaces made
        ''' underscores; a number is added when a template folder of that id already exists.
        ''' </summary>
        Public Shared Function BuildTemplateId(templateName As String) As String
            Dim invalidCharacters = Path.GetInvalidFileNameChars()
            Dim baseId = New String(templateName.Where(Function(c) Not invalidCharacters.Contains(c)).ToArray()).Trim().Replace(" "c, "_"c)
            If baseId = String.Empty Then baseId = "Template"
            Dim id = baseId
            Dim counter = 1
            While Directory.Exists(Path.Combine(FileSystem.PowerPointTemplates(True), id))
                counter += 1
                id = $"{baseId}_{counter}"
            End While
            Return id
        End Function

        Public Shared Function CreateEmptyTemplateAndFolder(templateName As String, id As String, details As String, isDynamic As Boolean, filePath As String) As Template
            Dim folder = Path.GetDirectoryName(filePath)
            Directory.CreateDirectory(folder)
            Dim fileManager As New TemplateFileManager(isDynamic, folder, Path.GetFileName(filePath))
            Return New Template(templateName, id, fileManager, details) With {.IsDynamic = isDynamic}
        End Function

        Public Shared Sub CreateTemplateFromPresentation(template As Template, presentation As Presentation)
            SaveCopy(template, presentation)
        End Sub

        ''' <summary>
        ''' Writes the presentation as the template's .potx file.
        ''' </summary>
        Public Shared Sub SaveCopy(template As Template, presentation As Presentation)
            template.FileManager.HasPotx = True
            presentation.SaveCopyAs(template.TemplatePath, PpSaveAsFileType.ppSaveAsOpenXMLTemplate)
        End Sub

        ''' <summary>
        ''' Saves the presentations open on the template file, so that they match the file just
        ''' written.
        ''' </summary>
        Public Shared Sub SavePresentations(template As Template)
            For Each presentation As Presentation In Engine.PowerPoint.Application.Presentations
                If String.Equals(presentation.FullName, template.TemplatePath, StringComparison.OrdinalIgnoreCase) Then presentation.Save()
            Next
        End Sub
    End Class
End Namespace
