Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.PowerPoint.AzureOpenAI

Namespace Settings.ViewModels
    ''' <summary>
    ''' The AI tab: the Azure OpenAI key, the model and whether the pane starts from the selection,
    ''' kept in the user settings.
    ''' </summary>
    Public Class AiPaneTabViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _settings As IAzureOpenAiSettings = UserSettings.Instance

        Public ReadOnly Property AiModels As List(Of AiModels) = [Enum].GetValues(GetType(AiModels)).Cast(Of AiModels).ToList()

        Public Property ApiKey As String
            Get
                Return _settings.AzureOpenAiApiKey
            End Get
            Set(value As String)
                _settings.AzureOpenAiApiKey = value
                NotifyPropertyChanged()
            End Set
        End Property

        Public Property SelectedAiModel As AiModels
            Get
                Return _settings.SelectedAiModel
            End Get
            Set(value As AiModels)
                _settings.SelectedAiModel = value
                NotifyPropertyChanged()
            End Set
        End Property

        Public Property GetInputFromSelectionEnabled As Boolean
            Get
                Return _settings.GetInputFromSelectionEnabled
            End Get
            Set(value As Boolean)
                _settings.GetInputFromSelectionEnabled = value
                NotifyPropertyChanged()
            End Set
        End Property
    End Class
End Namespace
