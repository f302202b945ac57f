Namespace PowerpointToolbox.SlideCheck.UI.View.Icons
    ''' <summary>
    ''' Interaction logic for DoubleSpaceIcon.xaml
    ''' </summary>
    Public Class DoubleSpaceIcon

    End Class
End Namespace
