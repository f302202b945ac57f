Imports System.Drawing
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions

Namespace PowerPoint.Templates.DynamicTemplates.TemplateList
Public NotInheritable Class DynamicTemplateContentHelper
    Implements IDynamicTemplateContentHelper

    Public Shared Function GetThumbnailSource(files As List(Of FileInfo)) As Image
        ' Sorting descending on the Boolean name test puts thumbnail.png ahead of the other files,
        ' since True sorts after False. The first PNG in that order is then taken, and First
        ' throws if the list holds no PNG at all.
        Dim filePath As String = files.OrderByDescending(Function(file) file.Name = "thumbnail.png").First(AddressOf HasPngExtension).FullName
        Return Image.FromFile(filePath)
    End Function

    Public Function GetTemplatePresentations(sourceFolder As String) As List(Of String) Implements IDynamicTemplateContentHelper.GetTemplatePresentations
        Dim files As List(Of FileInfo) = New DirectoryInfo(sourceFolder).EnumerateFiles().ToList()
        AssertHasConfigurationAndTemplateFiles(files)

        ' The extension test is case-sensitive and temporary Office files are dropped. Because the
        ' assertion above also counts temporary .potx files, this list can still be empty.
        Dim result As List(Of String) = files.Where(Function(f) f.Extension = ".potx" AndAlso Not f.IsOfficeTemporaryFile()).Select(Function(f) f.Name).ToList()
        Return result
    End Function

    Public Shared Sub AssertNoMissingFiles(fileInfos As List(Of FileInfo))
        Dim hasPngFile As Boolean = fileInfos.Any(AddressOf HasPngExtension)
        Dim hasTemplateFile As Boolean = fileInfos.Any(Function(file) file.Extension = ".potx")
        Dim hasConfigFile As Boolean = fileInfos.Any(Function(file) file.Name = "wizardConfiguration.json")
        If hasPngFile AndAlso hasTemplateFile AndAlso hasConfigFile Then
            Return
        End If

        ' Placeholders receive the marks in the order PNG, template, configuration. For example, a
        ' folder with a .potx and the configuration but no image gives ❌, ✔, ✔.
        Dim message As String = String.Format(Language.Messages.PowerPoint.TemplateManager.IncorrectFolderContent,
                                              ToTickmark(hasPngFile),
                                              ToTickmark(hasTemplateFile),
                                              ToTickmark(hasConfigFile))
        Throw New ErrorMessageException(message)
    End Sub

    Public Shared Sub AssertHasConfigurationAndTemplateFiles(files As List(Of FileInfo))
        Dim hasTemplateFile As Boolean = files.Any(Function(file) file.Extension = ".potx")
        Dim hasConfigFile As Boolean = files.Any(Function(file) file.Name = "wizardConfiguration.json")
        If hasTemplateFile AndAlso hasConfigFile Then
            Return
        End If

        Dim message As String = String.Format(Language.Messages.PowerPoint.TemplateManager.MissingTemplateOrConfig,
                                              ToTickmark(hasTemplateFile),
                                              ToTickmark(hasConfigFile))
        Throw New ErrorMessageException(message)
    End Sub

    Friend Shared Function ToTickmark(isOk As Boolean) As String
        Return If(isOk, "✔", "❌")
    End Function

    Private Shared Function HasPngExtension(file As FileInfo) As Boolean
        Return String.Equals(file.Extension.ToLowerInvariant(), ".png", StringComparison.OrdinalIgnoreCase)
    End Function


End Class
End Namespace
