' Edits a dynamic template: it opens the folder's wizardConfiguration.json with Process.Start and
' opens a .potx from the template's folder through the base editor. Before opening, the first
' presentation in PowerPoint's collection is flagged as unsaved. Open failures are only logged,
' and every save signals that PowerPoint templates are out of date.
Imports System.IO
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Logging

Namespace PowerPoint.Templates.DynamicTemplates.TemplateList
Public NotInheritable Class DynamicTemplateEditor
    Inherits BaseTemplateEditor

    Sub New(template As Template,
            changeHandler As ITemplatesAndStylesChangeHandler,
            templateBackupFactory As ITemplateBackupFactory)
        MyBase.New(template, changeHandler, templateBackupFactory)
    End Sub

    ''' <summary>
    ''' Open the template configuration file in a text editor
    ''' </summary>
    ''' <param name="templateFolder">The path of the folder containing the configuration file</param>
    Public Sub EditTemplateConfigurationFile(templateFolder As String)
        Dim configurationFilePath As String = Path.Combine(templateFolder, "wizardConfiguration.json")
        Process.Start(configurationFilePath)
    End Sub

    Public Overrides Sub OpenPotx(potxName As String)
        Dim presentations As Microsoft.Office.Interop.PowerPoint.Presentations = Engine.PowerPoint.Application.Presentations
        ' The caller passes only a file name, which is resolved against Template.TemplatePath
        ' before it reaches the base class.
        Dim potxPath As String = Path.Combine(Template.TemplatePath, potxName)
        Try
            MarkPresentationAsNotSaved(presentations)
            MyBase.OpenPotx(potxPath)
        Catch ex As Exception
            ' Any failure, including one from the base open, is logged and not rethrown, so the
            ' caller gets no signal that opening failed.
            Log.Error($"Failed to open and activate presentation {potxPath}", ex)
        End Try
    End Sub

    Private Shared Sub MarkPresentationAsNotSaved(presentations As Microsoft.Office.Interop.PowerPoint.Presentations)
        Try
            ' The COM collection is 1-based. With no presentation open, the index throws, and the
            ' empty Catch absorbs that.
            presentations(1).Saved = False.ToMsoTriState()
        Catch
            'ignore error when presentations is empty
        End Try
    End Sub

    Protected Overrides Sub OnPresentationSaved(presentationToSave As Microsoft.Office.Interop.PowerPoint.Presentation)
        ' The saved presentation is not inspected, so every save raises the signal.
        TemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOutOfDate()
    End Sub

End Class
End Namespace
