Imports System.Windows.Threading
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Async
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Integrator.SampleDocument
    ''' <summary>
    ''' Builds the reference document in a saved copy of the presentation: opens the copy, runs the
    ''' factory's steps on it in order and saves it. Each sample slide carries, beside the slide, a
    ''' box of what to check and a box for the reviewer's comments.
    ''' </summary>
    Public Class SampleDocumentCreator

        ''' <summary>Gap in points between the slide's right edge and the info boxes.</summary>
        Private Const InfoBoxMargin As Single = 10
        Private Const InfoBoxWidth As Single = 250
        Private Const InfoBoxHeight As Single = 40
        Private Const InfoBoxFontSize As Single = 10

        Private ReadOnly _operationsFactory As SampleDocumentOperationsFactory

        Public Sub New(operationsFactory As SampleDocumentOperationsFactory)
            _operationsFactory = operationsFactory
        End Sub

        ''' <summary>
        ''' The layout indexes are those of the first design's layouts, which the copy keeps.
        ''' </summary>
        Public Sub Create(filePath As String, titleOnlyLayoutIndex As Integer, titleAndContentLayoutIndex As Integer, generateChartsSlide As Boolean, tableStyleService As ITableStyleService)
            Dim newPresentation As Presentation = Engine.PowerPoint.Application.Presentations.Open(filePath, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
            Dim layouts As CustomLayouts = newPresentation.Designs(1).SlideMaster.CustomLayouts
            Dim tocController As TocController = TocControllerProvider.GetActiveController(newPresentation)
            Dim dispatcher As IThreadDispatcher = New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)

            For Each operation In _operationsFactory.Create(tocController, layouts(titleOnlyLayoutIndex), layouts(titleAndContentLayoutIndex), tableStyleService, generateChartsSlide)
                WaitWhilePumping(operation.ExecuteAsync(dispatcher, newPresentation))
            Next
            newPresentation.Save()
        End Sub

        ''' <summary>
        ''' Steps run on Office's thread; one that awaits is waited for while that thread keeps
        ''' handling its messages, so its continuations can run.
        ''' </summary>
        Private Shared Sub WaitWhilePumping(task As Task)
            If Not task.IsCompleted Then
                Dim frame As New DispatcherFrame()
                task.ContinueWith(Sub(t) frame.Continue = False, TaskScheduler.Default)
                Dispatcher.PushFrame(frame)
            End If
            task.GetAwaiter().GetResult()
        End Sub

        ''' <summary>
        ''' Adds the box of what to check beside the slide, from the given top, and returns its
        ''' bottom.
        ''' </summary>
        Public Shared Function CreateCheckInfoTextBox(slide As Slide, text As String, top As Integer) As Integer
            Return AddInfoBox(slide, text, top)
        End Function

        ''' <summary>Adds the box for the reviewer's comments beside the slide, from the given top.</summary>
        Public Shared Function CreateCommentInfoTextBox(slide As Slide, top As Integer) As Integer
            Return AddInfoBox(slide, Messages.Instance.SampleDocumentPPT.CommentsInfo, top)
        End Function

        Private Shared Function AddInfoBox(slide As Slide, text As String, top As Integer) As Integer
            Dim slideWidth As Single = CType(slide.Parent, Presentation).PageSetup.SlideWidth
            Dim box As Shape = slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, slideWidth + InfoBoxMargin, top, InfoBoxWidth, InfoBoxHeight)
            Dim textRange As TextRange = box.TextFrame.TextRange
            textRange.Text = text
            textRange.Font.Size = InfoBoxFontSize
            box.TextFrame.WordWrap = MsoTriState.msoTrue
            box.TextFrame.AutoSize = PpAutoSize.ppAutoSizeShapeToFitText
            Return CInt(Math.Ceiling(box.Top + box.Height))
        End Function

        ''' <summary>
        ''' The text of the slide's content placeholder, or Nothing when its layout has none.
        ''' </summary>
        Public Shared Function GetContentTextrange(slide As Slide) As TextRange
            For Each placeholder As Shape In slide.Shapes.Placeholders
                Dim placeholderType = placeholder.PlaceholderFormat.Type
                If placeholderType = PpPlaceholderType.ppPlaceholderBody OrElse placeholderType = PpPlaceholderType.ppPlaceholderObject Then
                    Return placeholder.TextFrame.TextRange
                End If
            Next
            Return Nothing
        End Function
    End Class
End Namespace
