Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Templates
    ''' <summary>
    ''' A LorviLin template (static or dynamic) as the template list holds it: its names, its
    ''' folder and files (through its file manager), and the tags it puts on the presentations made
    ''' from it, by which a presentation is known as a LorviLin one.
    ''' </summary>
    <Serializable>
    Public Class Template
        Public Property ID As String
        Public Property ShortName As String
        Public Property FullName As String
        Public Property Details As String
        <Newtonsoft.Json.JsonConverter(GetType(Common.Serialization.JsonImageConverter))>
        Public Property ThumbNail As System.Drawing.Image
        Public Property IsDynamic As Boolean
        Public Property IsDefault As Boolean
        ''' <summary>
        ''' Not saved with the template list, which gives it back from the template's folder.
        ''' </summary>
        <NonSerialized> Private _fileManager As ITemplateFileManager

        <Newtonsoft.Json.JsonIgnore>
        Public Property FileManager As ITemplateFileManager
            Get
                Return _fileManager
            End Get
            Friend Set(value As ITemplateFileManager)
                _fileManager = value
            End Set
        End Property

        Private _modifiedDate As Date?

        Public Sub New(shortName As String, id As String, fileManager As ITemplateFileManager, details As String)
            Me.ShortName = shortName
            Me.FullName = shortName
            Me.ID = id
            Me.FileManager = fileManager
            Me.Details = details
        End Sub

        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property TemplatePath As String
            Get
                Return FileManager.TemplatePath
            End Get
        End Property

        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property TemplateFolder As String
            Get
                Return FileManager.TemplateFolderPath
            End Get
        End Property

        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property OldPptxTemplatePath As String
            Get
                Return FileManager.OldPptxTemplatePath
            End Get
        End Property

        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property ThumbNailPath As String
            Get
                Return FileManager.ThumbNailPath
            End Get
        End Property

        ''' <summary>
        ''' When the template file was last written; read once until ResetModifiedDate.
        ''' </summary>
        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property ModifiedDate As Date
            Get
                If Not _modifiedDate.HasValue Then _modifiedDate = IO.File.GetLastWriteTime(TemplatePath)
                Return _modifiedDate.Value
            End Get
        End Property

        Public Sub ResetModifiedDate()
            _modifiedDate = Nothing
        End Sub

        ''' <summary>
        ''' Drops the thumbnail, so the next reader loads it again from ThumbNailPath.
        ''' </summary>
        Public Sub ResetThumbNail()
            ThumbNail = Nothing
        End Sub

        Public Function GetTemplatePath(fileName As String) As String
            Return FileManager.GetTemplatePath(fileName)
        End Function

        Public Function GetPotxFiles() As List(Of IO.FileInfo)
            Return FileManager.GetPotxFiles()
        End Function

        ''' <summary>
        ''' Writes the picture of the template's first slide to ThumbNailPath; a template without
        ''' slides is shown by a slide of its first layout, made in the copy opened here only.
        ''' </summary>
        Public Sub GenerateAndSaveThumbnail()
            Dim presentation = Engine.PowerPoint.Application.Presentations.Open(TemplatePath, MsoTriState.msoTrue, MsoTriState.msoTrue, MsoTriState.msoFalse)
            Try
                Dim slides = presentation.Slides
                If slides.Count = 0 Then slides.AddSlide(1, presentation.SlideMaster.CustomLayouts(1))
                slides(1).Export(ThumbNailPath, "PNG")
            Finally
                presentation.Close()
            End Try
            ResetThumbNail()
        End Sub

        ''' <summary>
        ''' The template a template file describes by its tags, in its folder under libraryFolder.
        ''' </summary>
        Public Shared Function BuildFromPres(presentation As Presentation, libraryFolder As String) As Template
            Dim id = GetTemplateID(presentation)
            Dim fileManager As New TemplateFileManager(False, IO.Path.Combine(libraryFolder, id), IO.Path.GetFileName(presentation.FullName))
            Dim template As New Template(presentation.Tags(TagKeys.PresentationTags.Template.TemplateShortName), id, fileManager,
                                         presentation.Tags(TagKeys.PresentationTags.Template.TemplateDetails))
            Dim fullName = presentation.Tags(TagKeys.PresentationTags.Template.TemplateFullName)
            If Not String.IsNullOrEmpty(fullName) Then template.FullName = fullName
            Return template
        End Function

        ''' <summary>
        ''' Records on the presentation the LorviLin version that last made it.
        ''' </summary>
        Public Shared Sub UpdateVersionTag(presentation As Presentation)
            presentation.Tags.Add(TagKeys.PresentationTags.LorviLinVersion, Common.Helpers.VersionHelper.GetCurrentVersion().ToString())
        End Sub

        Public Sub CreatePotxIfMissing()
            FileManager.CreatePotxIfMissing()
        End Sub

        ''' <summary>
        ''' True when the template file itself is open in PowerPoint (for editing).
        ''' </summary>
        Public Function IsOpen() As Boolean
            Return Engine.PowerPoint.Application.Presentations.IsOpen(TemplatePath)
        End Function

        ''' <summary>
        ''' A new untitled presentation from the template file, tagged as made from this template.
        ''' </summary>
        Public Function CreateNewPresentation() As Presentation
            Dim presentation = Engine.PowerPoint.Application.Presentations.Open(TemplatePath, MsoTriState.msoFalse, MsoTriState.msoTrue, MsoTriState.msoTrue)
            TagPresentation(presentation)
            Return presentation
        End Function

        Public Sub TagPresentation(presentation As Presentation)
            AddTemplateID(presentation, ID)
            presentation.Tags.Add(TagKeys.PresentationTags.Template.TemplateShortName, ShortName)
            presentation.Tags.Add(TagKeys.PresentationTags.Template.TemplateFullName, FullName)
            presentation.Tags.Add(TagKeys.PresentationTags.Template.TemplateDetails, If(Details, String.Empty))
        End Sub

        Public Shared Function HasTemplateID(presentation As Presentation) As Boolean
            Return Not String.IsNullOrEmpty(GetTemplateID(presentation))
        End Function

        Public Shared Function GetTemplateID(presentation As Presentation) As String
            Return presentation.Tags(TagKeys.PresentationTags.Template.ID)
        End Function

        Public Shared Sub AddTemplateID(presentation As Presentation, id As String)
            presentation.Tags.Add(TagKeys.PresentationTags.Template.ID, id)
        End Sub
    End Class
End Namespace
