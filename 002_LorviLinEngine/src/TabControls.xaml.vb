''' <summary>
''' Interaction logic for TabControls.xaml
''' </summary>
Partial Public Class TabControls
  ''' <summary>
  ''' Loads the shared layout from TabControls.xaml; without this call, a dictionary created from
  ''' code stays empty.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub
End Class
