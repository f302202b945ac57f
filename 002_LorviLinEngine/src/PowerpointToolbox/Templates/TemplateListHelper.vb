Imports System.IO
Imports Microsoft.Office.Core

Namespace PowerpointToolbox.Templates
    ''' <summary>
    ''' Files and folders of the templates of the template list.
    ''' </summary>
    Public NotInheritable Class TemplateListHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The templates folder, Nothing when the installation lacks it.
        ''' </summary>
        Public Shared Function GetTemplatesFolder() As DirectoryInfo
            Dim folder As New DirectoryInfo(Common.Config.FileSystem.PowerPointTemplates(True))
            Return If(folder.Exists, folder, Nothing)
        End Function

        ''' <summary>
        ''' The name, kept to the characters a folder name takes, and a unique suffix: "Q3 / Sales"
        ''' gives "Q3Sales_" followed by 8 hexadecimal digits.
        ''' </summary>
        Public Shared Function BuildTemplateId(templateName As String) As String
            Dim invalid = Path.GetInvalidFileNameChars()
            Dim kept = New String(templateName.Where(Function(c) Not invalid.Contains(c) AndAlso Not Char.IsWhiteSpace(c)).ToArray())
            Return $"{kept}_{Guid.NewGuid().ToString("N").Substring(0, 8)}"
        End Function

        ''' <summary>
        ''' A template whose file will be filePath, its folder created.
        ''' </summary>
        Public Shared Function CreateEmptyTemplateAndFolder(templateName As String, id As String, details As String, isDynamic As Boolean, filePath As String) As Template
            Dim folder = Path.GetDirectoryName(filePath)
            Directory.CreateDirectory(folder)
            Dim fileManager As New TemplateFileManager(isDynamic, folder, Path.GetFileName(filePath))
            Return New Template(templateName, id, fileManager, details) With {.IsDynamic = isDynamic}
        End Function

        ''' <summary>
        ''' Writes the presentation as the template file, then its thumbnail.
        ''' </summary>
        Public Shared Sub CreateTemplateFromPresentation(template As Template, presentation As MsPowerPoint.Presentation)
            SaveCopy(template, presentation)
            SavePresentations(template)
        End Sub

        Public Shared Sub SaveCopy(template As Template, presentation As MsPowerPoint.Presentation)
            template.TagPresentation(presentation)
            presentation.SaveCopyAs(template.GetTemplatePath(TemplateList.TemplateFileName),
                                    MsPowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLTemplate, MsoTriState.msoTriStateMixed)
            template.FileManager.HasPotx = True
            template.ResetModifiedDate()
        End Sub

        ''' <summary>
        ''' Brings the files made from the template file up to date: the old .pptx copy where one
        ''' is kept, and the thumbnail.
        ''' </summary>
        Public Shared Sub SavePresentations(template As Template)
            If File.Exists(template.OldPptxTemplatePath) Then
                Dim presentation = Engine.PowerPoint.Application.Presentations.Open(template.TemplatePath, MsoTriState.msoTrue, MsoTriState.msoFalse, MsoTriState.msoFalse)
                Try
                    presentation.SaveCopyAs(template.OldPptxTemplatePath, MsPowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentation, MsoTriState.msoTriStateMixed)
                Finally
                    presentation.Close()
                End Try
            End If
            template.GenerateAndSaveThumbnail()
        End Sub
    End Class
End Namespace
