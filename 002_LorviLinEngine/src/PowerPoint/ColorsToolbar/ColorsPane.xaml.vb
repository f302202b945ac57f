' Shows the colors toolbar view model in a pane and closes its popup whenever the dock-left or
' dock-right button is clicked.
Namespace PowerPoint.ColorsToolbar
Partial Public Class ColorsPane

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New(colorsToolbarViewModel As ColorsToolbarViewModel)
        InitializeComponent()
        DataContext = colorsToolbarViewModel

        AddHandler Me.DockLeft.Click, Sub() ClosePopup()
        AddHandler Me.DockRight.Click, Sub() ClosePopup()
    End Sub

    Public Sub ClosePopup()
        Popup.IsOpen = False
    End Sub

End Class
End Namespace
