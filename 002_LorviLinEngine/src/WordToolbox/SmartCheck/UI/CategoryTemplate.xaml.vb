' Code-behind for the CategoryTemplate XAML resource; it adds no members.
Namespace WordToolbox.SmartCheck.UI
Public Class CategoryTemplate
End Class
End Namespace
