' Code-behind for the WarningTemplate XAML resource; it adds no members.
Namespace WordToolbox.SmartCheck.UI
Public Class WarningTemplate
End Class
End Namespace
