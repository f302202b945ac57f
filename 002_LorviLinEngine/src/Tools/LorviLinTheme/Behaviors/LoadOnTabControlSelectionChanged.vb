' Reacts to tab changes in a TabControl whose items are view models. It runs the newly selected
' tab's load command. For tabs that have a presentation navigator, it also returns keyboard focus
' to the tab control once that navigator reports its master view activated and its layout
' selected. This focus hook is one-shot: FocusTabControl removes it as soon as it fires.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity
Imports LorviLin.Engine.PowerPoint.TOCV3.Helper
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs

Namespace Tools.LorviLinTheme.Behaviors
Public Class LoadOnTabControlSelectionChanged
  Inherits Behavior(Of TabControl)

  Private ReadOnly Property TabViewModelWithPresentationNavigator As ITabViewModelWithPresentationNavigator
    Get
      Return TryCast(AssociatedObject.SelectedItem, ITabViewModelWithPresentationNavigator)
    End Get
  End Property

  Protected Overrides Sub OnAttached()
    AddHandler AssociatedObject.SelectionChanged, AddressOf OnSelectionChanged
  End Sub

  Protected Overrides Sub OnDetaching()
    RemoveHandler AssociatedObject.SelectionChanged, AddressOf OnSelectionChanged
  End Sub

  Private Sub OnSelectionChanged(sender As Object, e As RoutedEventArgs)
    ' SelectionChanged bubbles up from nested selectors, such as lists or combo boxes inside a
    ' tab. Comparing sender to OriginalSource keeps only the TabControl's own selection changes.
    If Object.ReferenceEquals(sender, e.OriginalSource) Then
      If TabViewModelWithPresentationNavigator IsNot Nothing Then
        AddHandler TabViewModelWithPresentationNavigator.PresentationNavigator.MasterViewActivatedAndLayoutSelected, AddressOf FocusTabControl
      End If

      Dim selectedTab = TryCast(AssociatedObject.SelectedItem, ILoadableTabViewModel)
      If selectedTab IsNot Nothing Then
        selectedTab.OnLoadedCommand.Execute(Nothing)
      End If
    End If
  End Sub

  Private Sub FocusTabControl()
    RemoveHandler TabViewModelWithPresentationNavigator.PresentationNavigator.MasterViewActivatedAndLayoutSelected, AddressOf FocusTabControl
    AssociatedObject.Focus()
  End Sub
End Class
End Namespace
