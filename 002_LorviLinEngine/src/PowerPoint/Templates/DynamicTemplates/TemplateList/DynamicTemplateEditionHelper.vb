' Creates dynamic templates from a folder on disk and looks up their folders by key, working
' against the dynamic template list of the shared template list instance. CreateFromFolder hands
' that list a callback for the new template. The callback marks the template dynamic and checks
' the source files. It then writes a watermarked thumbnail into the template folder and copies the
' configuration and .potx files there.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.DynamicTemplates.TemplateList
    Public NotInheritable Class DynamicTemplateEditionHelper
        Private Sub New()
        End Sub

        Public Shared Function GetTemplateFolder(key As String) As String
            Dim template = GetTemplateByKey(key)
            Return template.TemplateFolder
        End Function

        Private Shared Function GetTemplateByKey(key As String) As Template
            ' A key with no matching dynamic template yields Nothing.
            Return GetDynamicTemplates().GetValueOrDefault(key, Nothing)
        End Function

        Private Shared Function GetDynamicTemplates() As Dictionary(Of String, Template)
            Return PowerpointToolbox.Templates.TemplateList.GetInstance(True).DynamicTemplateList
        End Function

        Public Shared Sub CreateFromFolder(name As String, description As String, folderPath As String)
            PowerpointToolbox.Templates.TemplateList.GetInstance(True).CreateDynamicTemplate(name, description, Sub(template, pres) CreateDynamicTemplateFromFolder(template, folderPath), True)
        End Sub

        Private Shared Sub CreateDynamicTemplateFromFolder(template As Template, sourceFolderPath As String)
            template.IsDynamic = True
            Dim destinationPath As String = template.TemplateFolder

            'Step 1 : retrieve the files from the folder
            Dim files As List(Of FileInfo) = New DirectoryInfo(sourceFolderPath).EnumerateFiles().ToList()
            ' Runs before anything is written, so a rejected folder gets no thumbnail or copied
            ' files from this method.
            DynamicTemplateContentHelper.AssertNoMissingFiles(files)

            'Step 2 : create a thumbnail from a slide in the selected folder and save it with an lorviLin Watermark
            Dim slide As Image = DynamicTemplateContentHelper.GetThumbnailSource(files)
            DynamicTemplateThumbnailWatermarker.CreateWatermarkedThumbnail(slide, destinationPath)

            'Step 3 : copy all the needed files (wizardConfiguration.json and potx) to the destination
            CopyTemplatesAndConfiguration(files, destinationPath)
        End Sub

        Private Shared Sub CopyTemplatesAndConfiguration(files As List(Of FileInfo), destination As String)
            Const configurationFileName As String = "wizardConfiguration.json"
            Const extension As String = ".potx"

            ' The list holds only the source folder's top-level files, and every other file type
            ' is left behind.
            Dim ls As List(Of FileInfo) = files _
                .Where(Function(file) file.Name = configurationFileName OrElse file.Extension = extension) _
                .ToList()

            ' FileInfo.CopyTo without an overwrite flag throws if a file of that name already
            ' exists in the destination.
            ls.ForEach(Sub(f) f.CopyTo(Path.Combine(destination, f.Name)))
        End Sub
    End Class
End Namespace
