' A single-selection search control that exposes the chosen entry's key through the SelectedItem
' dependency property. Picking a list entry stores that entry's KeyString and then closes the
' popup through the dispatcher. Emptying the text box clears SelectedItem back to Nothing, so the
' key and the visible text cannot disagree in that case.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls

Namespace PowerPoint.TemplateWizard.UI.View
Public Class SearchBar

    Public Shared ReadOnly SelectedItemProperty As DependencyProperty =
                               DependencyProperty.Register("SelectedItem", GetType(String),
                               GetType(SearchBar), New PropertyMetadata(Nothing))

    Public Property SelectedItem As String
        Get
            Return CStr(GetValue(SelectedItemProperty))
        End Get
        Set(ByVal value As String)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

    Private Sub SearchListBox_OnSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim senderListBox = CType(sender, ListBox)
        ' A Nothing selection, such as when the list is cleared, is skipped, so SelectedItem keeps
        ' the last chosen key.
        If (senderListBox.SelectedItem Is Nothing) Then
            Return
        End If

        Dim selectedListItem As IWizardListItem
        ' The list's items must implement IWizardListItem, or CType throws here.
        selectedListItem = CType(senderListBox.SelectedItem, IWizardListItem)
        SelectedItem = selectedListItem.KeyString
        ' Closing is queued at Background priority, so the current selection change finishes
        ' before the popup goes away.
        Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub() SearchPopup.IsOpen = False,
                                                         Threading.DispatcherPriority.Background).FireAndForget()
    End Sub

    Private Sub SearchBar_OnTextChanged(sender As Object, e As TextChangedEventArgs)
        If String.IsNullOrEmpty(Me.SearchBar.Text) Then
            SelectedItem = Nothing
        End If
    End Sub

End Class
End Namespace
