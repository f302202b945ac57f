' Hosts the Excel link contextual menu as a WPF window bound to its view model, and reports its
' screen rectangle and its closing to anything that highlights it.
Imports System.Windows
Imports System.Windows.Interop
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Public Class ExcelLinkContextualMenuWindow
    Implements IHighlightableElement
    Friend Sub New(viewModel As ExcelLinkContextualMenuViewModel)
        InitializeComponent()

        DataContext = viewModel

        ' Closing the window raises Disappeared, so highlighters learn the menu is gone.
        AddHandler Closed, Sub() RaiseEvent Disappeared()
    End Sub

    Public Overloads Sub Show()
        Me.SetOwner(New IntPtr(Engine.Instance.GetMainWindowHandle()))
        MyBase.Show()
    End Sub

    Public Function GetBounds() As Rect Implements IHighlightableElement.GetBounds
        Dim bounds = New Rect(Left, Top, Width, Height)
        Return bounds
    End Function

    Public Event Disappeared As IHighlightableElement.DisappearedEventHandler Implements IHighlightableElement.Disappeared

End Class
End Namespace
