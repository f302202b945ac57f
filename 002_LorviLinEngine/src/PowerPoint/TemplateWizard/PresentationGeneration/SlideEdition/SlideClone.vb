' Makes one copy of a template slide and fills in its placeholders. Insert pastes the source slide
' with its formatting right after the source, offset by the clone's index. It then replaces the
' copy's text parts from TextParts and its shape parts from ShapeParts. GetDownloadImageTasks
' rewrites http or https values in ShapeParts to local file paths in place. Shape replacement
' therefore sees those local paths only if the tasks have finished before Insert runs.
Imports LorviLin.Engine.PowerPoint.DynamicParts.TextParts
Imports LorviLin.Engine.PowerPoint.TemplateWizard.PresentationGeneration.ShapeEdition
Imports LorviLin.Engine.PowerPoint.TemplateWizard.PresentationGeneration.TextEdition
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Network
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition

    Public Class SlideClone

        Private ReadOnly _lineBreaksAlreadyFormatted As Boolean
        Private ReadOnly _statusDisplay As IStatusDisplay
        Private ReadOnly _mainThreadDispatcher As IThreadDispatcher
        Public ReadOnly Property TextParts As Dictionary(Of String, String)
        Private ReadOnly Property ShapeParts As Dictionary(Of String, String)

        Public Sub New(textParts As Dictionary(Of String, String),
                       shapeParts As Dictionary(Of String, String),
                       lineBreaksAlreadyFormatted As Boolean,
                       statusDisplay As IStatusDisplay,
                       mainThreadDispatcher As IThreadDispatcher)
            _lineBreaksAlreadyFormatted = lineBreaksAlreadyFormatted
            _statusDisplay = statusDisplay
            _mainThreadDispatcher = mainThreadDispatcher
            Me.TextParts = textParts
            Me.ShapeParts = shapeParts
        End Sub

        Public Sub Insert(presentation As Presentation, sourceSlideIndex As Integer, cloneIndex As Integer)
            Dim slideRange As SlideRange = presentation.Slides.Range(sourceSlideIndex)
            ' The clone's position is counted from the source slide. For example, with source
            ' slide 3, clone 0 lands at 4 and clone 2 lands at 6, so clones inserted in index
            ' order follow the source in sequence.
            Dim destinationIndex As Integer = sourceSlideIndex + 1 + cloneIndex
            Dim copiedSlides As SlideRange = KeepSourceFormattingCopier.CopyPasteSlidesKeepFormatting(slideRange, presentation, destinationIndex, Nothing)
            ' Interop slide ranges are 1-based, and only the first pasted slide is edited.
            Dim slideClone As Slide = copiedSlides(1)
            ReplaceTextParts(slideClone)
            ReplaceShapeParts(slideClone)
        End Sub

        Private Sub ReplaceTextParts(slide As Slide)
            Dim textPartFinder = New TextPartFinder(TextParts)
            Dim textReplacer = New CloneShapesTextReplacer(slide.Shapes.ToList(), textPartFinder, _lineBreaksAlreadyFormatted)
            textReplacer.Update()
            ' Notes are cleaned only after the text replacer has run over the slide's shapes.
            slide.CleanNoteTextIfExists()
        End Sub

        Private Sub ReplaceShapeParts(slide As Slide)
            Dim shapePartsReplacer = New ShapePartsReplacer(Nothing, ShapeParts, _statusDisplay, _mainThreadDispatcher)
            shapePartsReplacer.Replace(slide)
        End Sub

        Public Function GetDownloadImageTasks() As List(Of Threading.Tasks.Task)
            ' The keys are copied to a list first, so that later writes to ShapeParts(key) do not
            ' disturb an enumeration of the dictionary's own key collection.
            Dim shapePartIds As List(Of String) = ShapeParts.Keys.ToList()
            ' ToList forces the lazy Select, so each key's download starts at once and runs until
            ' its first Await.
            Return shapePartIds.Select(AddressOf ReplaceByDownloadedPathAsync).ToList()
        End Function

        Private Async Function ReplaceByDownloadedPathAsync(key As String) As Threading.Tasks.Task
            Dim path As String = ShapeParts(key)
            ' Values that are not http or https URLs are left unchanged.
            If PathHelper.IsHttpOrHttps(path) Then
                ShapeParts(key) = Await DownloadHelper.DownloadBytesToLocalFileAsync(path)
            End If
        End Function

    End Class

End Namespace
