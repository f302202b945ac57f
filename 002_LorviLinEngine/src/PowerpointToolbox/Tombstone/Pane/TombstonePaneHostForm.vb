Imports System.Reflection
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.Pane.ViewModels
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Tools.UI

Namespace PowerpointToolbox.Tombstone.Pane
    ''' <summary>
    ''' Hosts the tombstone pane in PowerPoint's task panes: one pane, built on the first call and
    ''' searched again each time it is shown.
    ''' </summary>
    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class TombstonePaneHostForm
        Inherits WPFHostForm

        Private Const PaneUri As String = "/Jalbera.LorviLin.Engine;component/PowerpointToolbox/Tombstone/Pane/Views/TombstonePane.xaml"

        Private Shared _customTaskPaneCollectionWrapper As CustomTaskPaneCollectionWrapper
        Private Shared _paneViewModel As PaneViewModel

        Public Shared Function ShowTombstonePane(customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper
            If _customTaskPaneCollectionWrapper Is Nothing Then
                _paneViewModel = New PaneViewModel()
                Dim pane = DirectCast(System.Windows.Application.LoadComponent(New Uri(PaneUri, UriKind.Relative)), System.Windows.FrameworkElement)
                pane.DataContext = _paneViewModel
                Dim hostForm As New TombstonePaneHostForm()
                hostForm.WPFHost.Child = pane
                _customTaskPaneCollectionWrapper = New CustomTaskPaneCollectionWrapper(Engine.PowerPoint.Application, customPanes, hostForm,
                                                                                       Messages.PowerPoint.Tombstone.PaneTitle)
            End If
            _customTaskPaneCollectionWrapper.Visible = True
            _paneViewModel.FiltersViewModel.ApplyFilters()
            Return _customTaskPaneCollectionWrapper
        End Function
    End Class
End Namespace
