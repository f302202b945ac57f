' Wraps a loadable tab view model so it can be shown alongside an agenda preview: header, icon and
' load command all delegate to the wrapped tab, while the preview view model is only held for
' binding.
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels

    Public Class TabWithPreview
        Implements ILoadableTabViewModel
        Public ReadOnly Property InnerLoadableTabViewModel As ILoadableTabViewModel
        Public ReadOnly Property AgendaPreviewViewModel As AgendaPreviewViewModel

        Public Sub New(innerLoadableTabViewModel As ILoadableTabViewModel, agendaPreviewViewModel As AgendaPreviewViewModel)
            Me.innerLoadableTabViewModel = innerLoadableTabViewModel
            Me.agendaPreviewViewModel = agendaPreviewViewModel
        End Sub

        ''' <summary>
        ''' The lambda reads the inner tab's command at execution time, so loading this tab runs the
        ''' wrapped tab's load logic.
        ''' </summary>
        Public ReadOnly Property OnLoadedCommand As ICommand = New ActionCommand(
            Sub() InnerLoadableTabViewModel.OnLoadedCommand.Execute(Nothing), True, "ActionCommand") _
            Implements ILoadableTabViewModel.OnLoadedCommand

        Public ReadOnly Property Header As String Implements ILoadableTabViewModel.Header
            Get
                Return InnerLoadableTabViewModel.Header
            End Get
        End Property

        Public ReadOnly Property IconKey As String Implements ILoadableTabViewModel.IconKey
            Get
                ' Falls back to an empty key when no inner tab is set.
                Return If(InnerLoadableTabViewModel?.IconKey, "")
            End Get
        End Property
    End Class
End Namespace
