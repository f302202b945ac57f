' Turns the open presentation into a dynamic template after the user confirms a name and
' description in a dialog. The template list is given CreateTemplateFiles as a callback. That
' callback works on a temporary copy of the presentation: it strips cross-references and sections,
' tags the copy, saves a watermarked thumbnail of its first slide and saves it as the template
' file. It then writes the wizard configuration as JSON next to that file. The configuration
' passed to the constructor both seeds the dialog and is what ends up in the JSON file.
Imports LorviLin.Engine.PowerPoint.TemplateWizard
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.Creator.ViewModels
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.Creator.Views
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.TemporaryDocument
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.SlideDeck
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports System.Drawing
Imports System.IO
Imports Newtonsoft.Json

Namespace PowerPoint.Templates.DynamicTemplates.Creator

    Public Class DynamicTemplateFromPresentationCreator

        Private ReadOnly _configuration As ConfigurationDTO

        Public Sub New(configuration As ConfigurationDTO)
            _configuration = configuration
        End Sub

        Public Function Create() As Boolean
            Dim viewModel = New DynamicTemplateCreatorViewModel(_configuration)
            Dim dialog = New DynamicTemplateCreatorWindow(viewModel)
            ' The dialog result is a nullable Boolean; a closed or cancelled dialog (Nothing or
            ' False) creates nothing and makes Create return False.
            Dim result = dialog.SaferShowDialogWithOwner(Nothing)

            If result Is Nothing OrElse Not result Then
                Return False
            End If

            CreateDynamicTemplate(viewModel.Name, viewModel.Description)

            Return True
        End Function

        Private Sub CreateDynamicTemplate(name As String, description As String)
            Dim templates = LorviLin.Engine.PowerpointToolbox.Templates.TemplateList.GetInstance(True)
            templates.CreateDynamicTemplate(name, description, AddressOf CreateTemplateFiles, True)
        End Sub

        Private Sub CreateTemplateFiles(template As Template, presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            Dim templateDestination As String = template.TemplateFolder

            template.IsDynamic = True
            ' All edits below target the copy held by tempPres rather than the presentation passed
            ' in, and the copy is disposed when the Using block ends.
            Using tempPres = TemporaryPresentation.FromCopyOf(presentation, Microsoft.Office.Interop.PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLTemplate)
                Dim sourceCopy As Microsoft.Office.Interop.PowerPoint.Presentation = tempPres.Presentation

                ' A failed cleanup returns from inside the Using block, so no thumbnail, template
                ' file or configuration file is written.
                If Not CleanPresentation(sourceCopy) Then
                    Return
                End If

                template.TagPresentation(sourceCopy)

                CreateCoverThumbnail(sourceCopy, templateDestination)

                sourceCopy.SaveCopyAs(template.GetTemplatePath("LorviLinTemplate.potx"), Microsoft.Office.Interop.PowerPoint.PpSaveAsFileType.ppSaveAsDefault, Microsoft.Office.Core.MsoTriState.msoTriStateMixed)
            End Using

            ' Runs after the Using block, so the configuration is written once the temporary copy
            ' has been disposed.
            WriteConfigurationFile(templateDestination)
        End Sub

        Private Shared Function CleanPresentation(sourceCopy As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
            If Not CrossReferenceCleaner.Clean(sourceCopy) Then
                Return False
            End If

            ' Once every slide sits in one section, deleting section 1 with deleteSlides set to
            ' False removes that section while keeping its slides.
            SectionsController.GroupAllSlidesInOneSection(sourceCopy)
            sourceCopy.SectionProperties.Delete(1, False)
            Return True
        End Function

        Private Shared Sub CreateCoverThumbnail(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, destination As String)
            Dim thumbnailData As Byte() = GetCoverSlideThumbnail(presentation)
            Dim thumbnail As Image = ByteArrayToImage(thumbnailData)

            DynamicTemplateThumbnailWatermarker.CreateWatermarkedThumbnail(thumbnail, destination)

        End Sub

        Private Shared Function GetCoverSlideThumbnail(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Byte()
            Dim creator As New ThumbnailCreator()
            ' Slides(1) is the first slide, so the presentation needs at least one slide; Single
            ' throws unless exactly one thumbnail comes back.
            Return creator.CreateThumbnails(New List(Of Microsoft.Office.Interop.PowerPoint.Slide) From {
                        presentation.Slides(1)
                    }).Single()
        End Function

        Private Shared Function ByteArrayToImage(bytes As Byte()) As Image

            Using stream As New MemoryStream(bytes)
                Return Image.FromStream(stream)
            End Using

        End Function
        Private Sub WriteConfigurationFile(destination As String)
            ' Properties that are Nothing are left out of the JSON rather than written as null.
            Dim jsonString = JsonConvert.SerializeObject(_configuration, New JsonSerializerSettings() With {
                    .NullValueHandling = NullValueHandling.Ignore
                })

            Dim filePathWithName = PathHelper.Combine(destination, "wizardConfiguration.json")

            Using streamWriter As New StreamWriter(File.OpenWrite(filePathWithName))
                streamWriter.Write(jsonString)
            End Using
        End Sub
    End Class
End Namespace
