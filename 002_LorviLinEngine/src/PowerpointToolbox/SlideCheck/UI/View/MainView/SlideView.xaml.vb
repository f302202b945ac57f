Namespace PowerpointToolbox.SlideCheck.UI.View.MainView
    ''' <summary>
    ''' Interaction logic for SlideView.xaml
    ''' </summary>
    Public Class SlideView
    End Class
End Namespace
