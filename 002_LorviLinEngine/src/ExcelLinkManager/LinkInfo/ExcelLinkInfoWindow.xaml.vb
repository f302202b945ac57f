' Hosts the link-information view model and implements the source-finder window contract. The
' constructor gives the view model a SourceDisplayer bound to this window before setting
' DataContext and loading the XAML. This ordering means the commands already have a displayer when
' bindings are created.
Imports LorviLin.Engine.ExcelLinkManager.LinkInfo
Imports LorviLin.Engine.Onboarding.UI.Helpers
Imports LorviLin.Common.Extensions

Namespace ExcelLinkManager.LinkInfo
''' <summary>
''' <para>
''' Represents the 'LorviLin Link' window.<br/>
''' It allows to display informations about selected link.
''' </para>
''' </summary>
Public Class ExcelLinkInfoWindow : Inherits Tools.LorviLinTheme.Windows.WpfWindow
    Implements ImportExcel.ISourceFinderWindow

    Friend Sub New(viewModel As ExcelLinkInfoViewModel)
        viewModel.SourceDisplayer = New ImportExcel.SourceDisplayer(Me)
        DataContext = viewModel
        InitializeComponent()
    End Sub

    Public Function GetHandle() As IntPtr Implements ImportExcel.ISourceFinderWindow.GetHandle
        Return Me.GetWindowHandle()
    End Function

    Public Sub CenterToParentWindow() Implements ImportExcel.ISourceFinderWindow.CenterToParentWindow
        Dim windowRectangleService = New WindowRectangleService
        Dim rectangle = windowRectangleService.GetMainWindowRectangle()
        ' Centres this window on the main window. For example, with rectangle Left 100 and Width
        ' 800, and an ActualWidth of 400, Left becomes 100 + (800 − 400) / 2 = 300.
        Left = rectangle.Left + (rectangle.Width - ActualWidth) / 2
        Top = rectangle.Top + (rectangle.Height - ActualHeight) / 2
    End Sub

End Class
End Namespace
