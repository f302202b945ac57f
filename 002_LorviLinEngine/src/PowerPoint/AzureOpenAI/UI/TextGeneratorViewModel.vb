' Drives one AI text generator in the pane. It holds the prompt and input, sends them to the Azure
' AI controller for the model chosen in user settings, and keeps every returned output in a
' history the user can page through, copy or insert into the selected shape. A fresh generation
' authenticates, clears the history and remembers the prompt; a regeneration reuses that
' remembered prompt and appends a new output. IsGenerating brackets each run and, together with
' Prompt and Input, decides IsGenerateEnabled, so each of their setters also raises a change for
' it.
Imports System.Threading
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Authentication
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Controller
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information

Namespace PowerPoint.AzureOpenAI.UI
Public Class TextGeneratorViewModel
    Inherits NotifyPropertyChangedBase
    Implements IAiContentGeneratorViewModel

    ''' <summary>
    ''' A new source is created for every request, and StopGenerating cancels the latest one; it is
    ''' Nothing until the first request, hence the null-conditional call there.
    ''' </summary>
    Private _cancellationTokenSource As CancellationTokenSource
    Private ReadOnly _authentication As IAzureAIAuthentication
    ''' <summary>
    ''' Outputs produced for the remembered prompt, oldest first; CurrentIndex points at the one on
    ''' display.
    ''' </summary>
    Private ReadOnly _outputHistory As New List(Of String)
    Private Property CurrentIndex As Integer
    Private ReadOnly Property AllAiModels As Dictionary(Of AiModels, AzureAiController)
    ''' <summary>
    ''' Looked up on each access from the model in user settings; it is Nothing when AllAiModels has
    ''' no controller for that model.
    ''' </summary>
    Private ReadOnly Property SelectedAiController As AzureAiController
        Get
            Dim selectedModel As AiModels = UserSettings.Instance.SelectedAiModel
            Return If(AllAiModels.ContainsKey(selectedModel), AllAiModels(selectedModel), Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Output of the model
    ''' </summary>
    Public Property CurrentOutput As String
    ''' <summary>
    ''' Can show previous output
    ''' </summary>
    Public ReadOnly Property HasPreviousOutput As Boolean
        Get
            Return CurrentIndex > 0
        End Get
    End Property
    ''' <summary>
    ''' Can show next output
    ''' </summary>
    Public ReadOnly Property HasNextOutput As Boolean
        Get
            ' With three outputs, index 1 still has a next entry while index 2 does not.
            Return _outputHistory.Count > 1 AndAlso CurrentIndex < _outputHistory.Count - 1
        End Get
    End Property
    Public ReadOnly Property HasAtLeastOneOutput As Boolean
        Get
            Return _outputHistory.Any()
        End Get
    End Property
    Public Property Name As String Implements IAiContentGeneratorViewModel.Name
    Public Property Type As ContentGeneratorTypes Implements IAiContentGeneratorViewModel.Type
    Private _input As String
    Public Property Input As String Implements IAiContentGeneratorViewModel.Input
        Get
            Return _input
        End Get
        Set(ByVal value As String)
            _input = value
            NotifyPropertiesChanged(NameOf(Input), NameOf(IsGenerateEnabled))
        End Set
    End Property
    Private _prompt As String
    Public Property Prompt As String
        Get
            Return _prompt
        End Get
        Set(ByVal value As String)
            _prompt = value
            NotifyPropertiesChanged(NameOf(Prompt), NameOf(IsGenerateEnabled))
        End Set
    End Property

    Private _currentPrompt As String
    Public ReadOnly Property IsGenerateEnabled As Boolean
        Get
            ' Needs a non-blank prompt, a non-blank input unless the type is CustomRequest, and no
            ' run in progress: prompt "x" with empty input is enabled only for CustomRequest.
            Return Not String.IsNullOrWhiteSpace(Prompt) AndAlso (Not String.IsNullOrWhiteSpace(Input) OrElse Type = ContentGeneratorTypes.CustomRequest) AndAlso Not IsGenerating
        End Get
    End Property
    Private _isGenerating As Boolean
    Public Property IsGenerating As Boolean
        Get
            Return _isGenerating
        End Get
        Set(ByVal value As Boolean)
            _isGenerating = value
            NotifyPropertiesChanged(NameOf(IsGenerating), NameOf(IsGenerateEnabled))
        End Set
    End Property

    Public ReadOnly Property GenerateCommand As ICommand
    Public ReadOnly Property StopCommand As ICommand Implements IAiContentGeneratorViewModel.StopCommand
    Public ReadOnly Property CopyOutputCommand As ICommand
    Public ReadOnly Property RegenerateCommand As ICommand
    Public ReadOnly Property PreviousOutputCommand As ICommand
    Public ReadOnly Property NextOutputCommand As ICommand
    Public ReadOnly Property InsertCommand As ICommand

    Private Sub Generate()
        GenerateAsync().FireAndForget(Nothing)
    End Sub

    Private Sub RegenerateOutput()
        RegenerateAsync().FireAndForget(Nothing)
    End Sub

    Private Async Function GenerateAsync() As Task
        Try
            ' Set before authenticating so generation is disabled during sign-in too; the Finally
            ' resets it after failure or a failed sign-in.
            IsGenerating = True
            Await _authentication.AuthenticateAsync
            If _authentication.IsAuthenticated Then
                _outputHistory.Clear()
                CurrentIndex = 0
                ' Kept apart from Prompt so a regeneration repeats this request even if the prompt
                ' box has changed since.
                _currentPrompt = Prompt
                Await GenerateActionAsync(Prompt)
            Else : Return
            End If
        Finally
            IsGenerating = False
        End Try
    End Function

    Private Async Function GenerateActionAsync(usedPrompt As String) As Task
        ' The token source is handed to the controller so StopGenerating can cancel the request in
        ' flight.
        _cancellationTokenSource = New CancellationTokenSource()
        Dim result As String = Await SelectedAiController.GetResponseAsync(New AzureAiInput(usedPrompt, Input),
                                                                           UserSettings.Instance.ModelUrl, _cancellationTokenSource)
        ' A cancelled request leaves the history untouched. On a fresh run the index is 0, so the
        ' new result is shown; on a regeneration the index still points at the earlier entry until
        ' ScrollPreview moves it.
        If Not _cancellationTokenSource.IsCancellationRequested Then
            _outputHistory.Add(result)
            CurrentOutput = _outputHistory(CurrentIndex)
        End If

        ' CurrentOutput and the history flags have no notifying setters, so the view is told about
        ' all of them here.
        NotifyPropertiesChanged(NameOf(CurrentOutput), NameOf(HasAtLeastOneOutput),
                                NameOf(HasPreviousOutput), NameOf(HasNextOutput))
    End Function
    Private Async Function RegenerateAsync() As Task
        Try
            IsGenerating = True
            Await _authentication.AuthenticateAsync
            If _authentication.IsAuthenticated Then
                Await GenerateActionAsync(_currentPrompt)
                ' With history [A] at index 0, the request appends B to give [A, B], and moving by
                ' 1 shows B at index 1.
                ScrollPreview(1)
            End If
        Finally
            IsGenerating = False
        End Try
    End Function

    Private Sub StopGenerating()
        _cancellationTokenSource?.Cancel()
        ' Cleared at once so the UI re-enables generation without waiting; the awaiting run's
        ' Finally clears it again later.
        IsGenerating = False
    End Sub

    Private Sub CopyOutput()
        ' Nothing is copied when there is no output, and a clipboard failure is logged as a
        ' warning rather than passed on.
        If String.IsNullOrEmpty(CurrentOutput) Then
            Return
        End If

        Try
            System.Windows.Clipboard.SetText(CurrentOutput)
            Log.Info("Copied output to clipboard")
        Catch ex As Exception
            Log.Warning($"Could not copy output to clipboard: {ex}")
        End Try
    End Sub

    ''' <summary>
    ''' A negative offset pages back; the result must stay between 0 and the last history index,
    ''' which HasPreviousOutput and HasNextOutput report, or the list indexer throws.
    ''' </summary>
    Private Sub ScrollPreview(offset As Integer)
        CurrentIndex += offset
        CurrentOutput = _outputHistory(CurrentIndex)
        NotifyOutputChanged()
    End Sub

    Private Sub NotifyOutputChanged()
        NotifyPropertiesChanged(NameOf(CurrentOutput), NameOf(HasAtLeastOneOutput),
                                NameOf(HasPreviousOutput), NameOf(HasNextOutput))
    End Sub

    ''' <summary>
    ''' Replaces the text of the selected shape's text range with the shown output; no selection
    ''' does nothing, while an empty selection or one without text gets a warning.
    ''' </summary>
    Private Sub InsertOutput()
        Dim selection = Engine.PowerPoint.Application.TryGetSelection()
        If selection Is Nothing Then : Return
        End If
        If selection.IsEmpty Then
            InformationWindow.DisplayWarningWindow(Messages.PowerPoint.AiPane.SelectAShape, Nothing)
            Return
        End If

        Dim textRange = selection.TryGetTextRange
        If textRange Is Nothing Then
            InformationWindow.DisplayWarningWindow(Messages.PowerPoint.AiPane.SelectAShapeThatCanContainText, Nothing)
            Return
        End If

        textRange.Text = CurrentOutput
    End Sub

    Private Sub SelectionChangedHandler(selection As Microsoft.Office.Interop.PowerPoint.Selection)
        ' Only when the user enables taking input from the selection; going through the Input
        ' setter also refreshes IsGenerateEnabled.
        If Not UserSettings.Instance.GetInputFromSelectionEnabled Then : Return
        End If

        Input = selection.GetInputFromSelection()
    End Sub

End Class

End Namespace
