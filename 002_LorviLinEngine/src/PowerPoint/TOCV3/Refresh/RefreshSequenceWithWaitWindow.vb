' Runs agenda operations behind a wait window, showing each operation's label as the window title
' while that operation executes. Execute builds a fresh view model and dispatcher, hands
' ExecuteSteps to the async wait-window action, and shows the dialog with errors passed through.
Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.TOCV3.Refresh

    Public Class RefreshSequenceWithWaitWindow
        Implements IRefreshSequence

        Private ReadOnly Property Steps As IList(Of IAgendaOperation)

        Private Property WaitWindowViewModel As AsyncWaitWindowViewModel

        Private Property ThreadDispatcher As IThreadDispatcher

        Public Sub New(steps As IList(Of IAgendaOperation))
            Me.Steps = steps
        End Sub

        Public Sub Execute() Implements IRefreshSequence.Execute

            InitializeWaitWindow()

            Dim asyncAction As New AsyncWaitWindowAction(AddressOf ExecuteSteps, WaitWindowViewModel, ThreadDispatcher)
            Dim window As New AsyncWaitWindow(WaitWindowViewModel, asyncAction, Engine.Instance)

            window.ShowTransitoryDialog(ErrorHandling.PassThrough)

        End Sub

        ''' <summary>
        ''' Recreated on each Execute, so a repeated run does not reuse the previous window's view
        ''' model or dispatcher.
        ''' </summary>
        Private Sub InitializeWaitWindow()

            WaitWindowViewModel = New AsyncWaitWindowViewModel(Nothing, Nothing)
            ThreadDispatcher = New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)

        End Sub

        Private Function ExecuteSteps(
            ByVal statusDisplay As IStatusDisplay,
            ByVal dispatcher As IThreadDispatcher
        ) As Task

            For Each [step] In Steps
                statusDisplay.Title = [step].Label

                [step].Execute(dispatcher, statusDisplay)
            Next [step]

            ' Every step has already run synchronously inside this call, so the task returned is
            ' already complete.
            Return TaskExtensions2.CompletedTask
        End Function


    End Class
End Namespace
