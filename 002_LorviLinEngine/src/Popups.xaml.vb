''' <summary>
''' Interaction logic for Popups.xaml
''' </summary>
Partial Public Class Popups
  ''' <summary>
  ''' Loads the shared layout from Popups.xaml; without this call, a dictionary created from code
  ''' stays empty.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub
End Class
