' Holds the texts for a plain error window: the window title always comes from the localized
' messages, while the inner title and details are whatever the caller passes in.
Imports System.Windows
Imports LorviLin.Common
Imports LorviLin.Common.Language

Namespace Tools.LorviLinTheme.Windows.Error
    Friend Class ErrorViewModel
        Implements IErrorViewModel

        Public ReadOnly Property WindowTitle As String Implements IErrorViewModel.WindowTitle
        Public ReadOnly Property InnerTitle As String Implements IErrorViewModel.InnerTitle
        Public ReadOnly Property Details As String Implements IErrorViewModel.Details

        ''' <summary>
        ''' The $ type character makes both parameters String.
        ''' </summary>
        Public Sub New(title$, details$)
            _WindowTitle = [Messages].ErrorWindow.Title
            _Details = details
            _InnerTitle = title
        End Sub
    End Class
End Namespace
