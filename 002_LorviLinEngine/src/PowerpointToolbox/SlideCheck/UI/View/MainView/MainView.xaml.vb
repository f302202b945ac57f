Imports System.Windows.Controls

Namespace PowerpointToolbox.SlideCheck.UI.View.MainView
    ''' <summary>
    ''' Interaction logic for MainView.xaml
    ''' </summary>
    Public Class MainView
    End Class

    ''' <summary>
    ''' Interaction logic for MainViewHeader.xaml
    ''' </summary>
    Public Class MainViewHeader
    End Class

End Namespace
