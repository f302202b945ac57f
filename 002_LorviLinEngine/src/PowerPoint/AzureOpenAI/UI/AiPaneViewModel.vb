' Backs the AI pane: it holds the available content generators, tracks the selected one, and
' raises change notification so the view follows the selection. It also exposes a command that
' opens the settings window on the AI pane tab. The first generator is selected at construction,
' or none if the list is empty.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Input
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.PowerPoint.Templates.UI

Namespace PowerPoint.AzureOpenAI.UI
    Public Class AiPaneViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase

        Dim _selectedAiContentGeneratorViewModel As IAiContentGeneratorViewModel
        Public ReadOnly Property ContentGenerators As List(Of IAiContentGeneratorViewModel)
        Private ReadOnly _settingsViewModelFactory As SettingsViewModelFactory
        Public Property SelectedAiContentGeneratorViewModel As IAiContentGeneratorViewModel
            Get
                Return _selectedAiContentGeneratorViewModel
            End Get
            Set(ByVal value As IAiContentGeneratorViewModel)
                _selectedAiContentGeneratorViewModel = value
                ' The name string must match the property name exactly, or bindings to the
                ' selection will not refresh.
                NotifyPropertyChanged("SelectedAiContentGeneratorViewModel")
            End Set
        End Property

        ''' <summary>
        ''' Always enabled; each execution builds a fresh settings view model through the factory.
        ''' </summary>
        Public ReadOnly Property OpenSettingsCommand As ICommand = New ActionCommand(AddressOf OpenSettings, True, "ActionCommand")


        Public Sub New(settingsViewModelFactory As SettingsViewModelFactory,
                       generators As List(Of IAiContentGeneratorViewModel))
            _settingsViewModelFactory = settingsViewModelFactory
            ContentGenerators = generators
            ' FirstOrDefault leaves the selection as Nothing for an empty list instead of
            ' throwing, but a Nothing list still throws here.
            SelectedAiContentGeneratorViewModel = ContentGenerators.FirstOrDefault()
        End Sub

        Private Sub OpenSettings()
            Dim viewModel As SettingsViewModel = _settingsViewModelFactory.Create()
            Engine.Instance.DisplaySettings(viewModel, SettingsTab.AiPane)
        End Sub
    End Class
End Namespace
