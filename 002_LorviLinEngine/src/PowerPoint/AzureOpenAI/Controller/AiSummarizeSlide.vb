Imports System.Windows.Threading
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings

Namespace PowerPoint.AzureOpenAI.Controller
    ''' <summary>
    ''' Asks the AI service for a summary of the text of the slide shown, and writes it in the
    ''' slide's speaker notes, after what they already hold.
    ''' </summary>
    Public Class AiSummarizeSlide
        Public Const SummarizePrompt As String = "Summarize the following slide in a few sentences, in the language of the slide."

        Private ReadOnly _controller As AzureAiController
        Private ReadOnly _user As IUserPromptService

        Public Sub New(controller As AzureAiController, user As IUserPromptService)
            _controller = controller
            _user = user
        End Sub

        Public Sub SummarizeSlide()
            Dim slide = DirectCast(Engine.PowerPoint.Application.ActiveWindow.View.Slide, Slide)
            Dim slideText = GetSlideText(slide)
            If String.IsNullOrWhiteSpace(slideText) Then
                _user.Warn(New UserWarningParameters("Summarize slide", "The slide has no text to summarize."))
                Return
            End If
            Dim endpoint = Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.AzureAiApp.Endpoint
            Dim summary = WaitWhilePumping(_controller.GetResponseAsync(New AzureAiInput(SummarizePrompt, slideText), endpoint, Nothing))
            Dim notes = slide.NotesPage.Shapes.Placeholders(2).TextFrame.TextRange
            notes.InsertAfter(If(notes.Text.Length > 0, vbCr, "") & summary)
        End Sub

        ''' <summary>The texts of the slide's shapes that hold text, one a paragraph.</summary>
        Public Shared Function GetSlideText(slide As Slide) As String
            Return String.Join(vbCr, slide.Shapes.Cast(Of Shape)().
                Where(Function(shape) shape.HasTextFrame = MsoTriState.msoTrue).
                Select(Function(shape) shape.TextFrame.TextRange.Text).
                Where(Function(text) text.Length > 0))
        End Function

        ''' <summary>The request runs while Office's thread keeps handling its messages.</summary>
        Private Shared Function WaitWhilePumping(Of T)(task As Task(Of T)) As T
            If Not task.IsCompleted Then
                Dim frame As New DispatcherFrame()
                task.ContinueWith(Sub(finished) frame.Continue = False, TaskScheduler.Default)
                Dispatcher.PushFrame(frame)
            End If
            Return task.GetAwaiter().GetResult()
        End Function
    End Class
End Namespace
