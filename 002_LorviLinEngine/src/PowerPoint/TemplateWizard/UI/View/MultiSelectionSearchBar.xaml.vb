' Keeps the search popup lined up with the selected-items border as that border grows, shrinks or
' hides. The size and visibility handlers store the border's height, then call
' RepositionSearchPopup. That method acts only while the popup is open: it queues a
' Background-priority call on the main dispatcher that invokes Popup's non-public Reposition
' method through reflection.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls

Namespace PowerPoint.TemplateWizard.UI.View
Public Class MultiSelectionSearchBar

    Private _selectedItemsBorderSize As Double = 0

    Private Sub SelectedItemsBorder_OnSizeChanged(sender As Object, e As SizeChangedEventArgs)
        Dim newSize = e.NewSize.Height
        ' Height changes under one unit are ignored. For example, 31.4 to 31.9 does not
        ' reposition, which avoids a round of repositioning for every tiny layout change.
        If Math.Abs(newSize - _selectedItemsBorderSize) < 1 Then Return
        _selectedItemsBorderSize = newSize

        RepositionSearchPopup()
    End Sub

    Private Sub SelectedItemsBorder_OnIsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim visible = CBool(e.NewValue)
        If visible Then Return

        ' A hidden border reports no new size, so the stored height is reset to 0. A later size
        ' change after it is shown again then counts as a real change.
        _selectedItemsBorderSize = 0
        RepositionSearchPopup()
    End Sub

    Private Sub RepositionSearchPopup()
        If SearchPopup.IsOpen Then
            Engine.Instance.MainThreadDispatcher.InvokeAsync(
                Sub()
                    Dim methodInfo = GetType(Popup).GetMethod("Reposition",
                        Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                    methodInfo.Invoke(SearchPopup, Nothing)
                End Sub,
                Threading.DispatcherPriority.Background).FireAndForget()
        End If
    End Sub
End Class
End Namespace
