' Opens a static template's .potx for editing through the base editor and, when that presentation
' is saved, brings the dependent artifacts back in line. On each save, an existing legacy .pptx
' copy is rewritten, the thumbnail is regenerated, and PowerPoint's default template is updated if
' this template is the default. The template's modified date is reset last. Any failure during
' these steps is reported instead of thrown.
Imports System.IO
Imports LorviLin.Engine.OfficeAddin.Office
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange

Namespace PowerpointToolbox.Templates

    Public Class StaticTemplateEditor
        Inherits PowerPoint.Templates.BaseTemplateEditor

        Public Sub New(template As Template, changeHandler As ITemplatesAndStylesChangeHandler, templateBackupFactory As ITemplateBackupFactory)
            MyBase.New(template, changeHandler, templateBackupFactory)
        End Sub

        ''' <summary>
        ''' CreatePotxIfMissing runs before the base open, so a template that has no .potx yet gets
        ''' one before its path is opened.
        ''' </summary>
        Public Sub OpenPotx()
            Template.CreatePotxIfMissing()
            MyBase.OpenPotx(Template.TemplatePath)
        End Sub

        ''' <summary>
        ''' Save hook for the base editor. Exceptions go to Engine.Instance.HandleException, so a
        ''' failed refresh is reported and not raised into the save.
        ''' </summary>
        Protected Overrides Sub OnPresentationSaved(presentationToSave As Microsoft.Office.Interop.PowerPoint.Presentation)
            Try
                ' Saves of other presentations are ignored.
                If Not IsCurrentPresentation(presentationToSave) Then Return
                RefreshPptx()
                RefreshThumbnail()
                RefreshDefaultPptTemplateIfNeeded()
                ' Runs last, so the date is reset only when every refresh above succeeded; an
                ' exception skips it.
                Template.ResetModifiedDate()
            Catch ex As Exception
                Engine.Instance.HandleException(ex, "Static template edition", True, Nothing)
            End Try
        End Sub

        Private Sub RefreshPptx()
            ' Only an existing legacy .pptx is overwritten and none is created. SaveCopyAs writes
            ' an OpenXML copy and leaves the open .potx as the document being edited.
            If File.Exists(Template.OldPptxTemplatePath) Then
                Presentation.SaveCopyAs(Template.OldPptxTemplatePath,
                                       Microsoft.Office.Interop.PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentation,
                                       Microsoft.Office.Core.MsoTriState.msoTriStateMixed)
            End If
        End Sub

        Private Sub RefreshThumbnail()
            Template.GenerateAndSaveThumbnail()
        End Sub

        Private Sub RefreshDefaultPptTemplateIfNeeded()
            If Not Template.IsDefault Then Return
            Backstage.TemplateIntegration.MakeDefaultLorvilinTemplateTheDefaultPptTemplate()
        End Sub

    End Class
End Namespace
