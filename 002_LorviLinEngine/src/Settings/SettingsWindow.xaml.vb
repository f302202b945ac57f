Imports System.Windows
Imports LorviLin.Engine.Settings.ViewModels

Namespace Settings
    ''' <summary>
    ''' The settings window: one tab per SettingsTab, each showing its part of the SettingsViewModel.
    ''' </summary>
    Partial Public Class SettingsWindow
        Inherits Window

        Public Sub New(settingsViewModel As SettingsViewModel)
            InitializeComponent()
            DataContext = settingsViewModel
        End Sub

        ''' <summary>Opens on the given tab instead of the first.</summary>
        Public Sub SelectInitialTab(tab As SettingsTab)
            Tabs.SelectedIndex = CInt(tab)
        End Sub

        Private Sub CloseButton_Click(sender As Object, e As RoutedEventArgs)
            Close()
        End Sub
    End Class
End Namespace
