Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.Translator
    ''' <summary>
    ''' Runs a text replacer behind a wait window that names the target language of the user
    ''' settings.
    ''' </summary>
    Public Class WithWaitWindow
        Private ReadOnly _replacer As ITextReplacer
        Private ReadOnly _settings As UserSettings

        Public Sub New(replacer As ITextReplacer, settings As UserSettings)
            _replacer = replacer
            _settings = settings
        End Sub

        ''' <summary>
        ''' Returns once the replacement is over. The shapes are changed on the main thread, while
        ''' the window waits for the translation.
        ''' </summary>
        Public Sub ReplaceIn(shapes As IList(Of Shape))
            Dim viewModel = New AsyncWaitWindowViewModel(Messages.PowerPoint.Translator.Translating,
                                                         String.Format(Messages.PowerPoint.Translator.TranslationInfo, _settings.TranslatorTargetLanguage))
            Dim action = New AsyncWaitWindowAction(Function(statusDisplay, dispatcher) dispatcher.DispatchAsync(Function() _replacer.AsyncReplaceIn(shapes)),
                                                   viewModel, New ThreadDispatcher(Engine.Instance.MainThreadDispatcher))
            Dim window = New AsyncWaitWindow(viewModel, action, Engine.Instance)
            window.ShowTransitoryDialog(ErrorHandling.UseDefaultErrorWindow)
        End Sub
    End Class
End Namespace
