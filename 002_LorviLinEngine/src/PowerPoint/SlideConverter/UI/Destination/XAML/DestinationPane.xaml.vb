' Code-behind of the destination pane control. It builds the control's XAML under the add-in's UI
' culture and binds it to a new DestinationPaneViewModel. It starts loading layout previews once
' the control has loaded.
Imports System.Globalization
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Destination.ViewModels

Namespace PowerPoint.SlideConverter.UI.Destination.XAML
    Public Class DestinationPane
        Private ReadOnly Property ViewModel As DestinationPaneViewModel
            Get
                Return CType(DataContext, DestinationPaneViewModel)
            End Get
        End Property

        Public Sub New(model As DestinationPaneModel)
            ' InitializeComponent runs before DataContext is assigned.
            Initialize()

            DataContext = New DestinationPaneViewModel(model)
        End Sub

        Private Sub Initialize()
            ' The thread's UI culture is swapped only around InitializeComponent, so the XAML
            ' loads under LorviLinUICulture. The original culture is not restored if
            ' InitializeComponent throws.
            Dim OriginalCulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
            Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
            InitializeComponent()
            Thread.CurrentThread.CurrentUICulture = OriginalCulture
        End Sub

        Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
            ViewModel.LoadLayoutPreviews()
        End Sub
    End Class
End Namespace
