' Implements IModalWindowDisplayer by showing the window through the SaferShowDialogWithOwner
' extension, with no explicit arguments.
Imports System.Windows
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.LorviLinTheme.Windows
    Public Class ModalWindowDisplayer
        Implements IModalWindowDisplayer

        Public Sub DisplayModal(window As Window) Implements IModalWindowDisplayer.DisplayModal
            window.SaferShowDialogWithOwner()
        End Sub
    End Class
End Namespace
