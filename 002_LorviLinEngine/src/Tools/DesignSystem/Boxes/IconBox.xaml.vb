' Bundles an icon element with its label and fill brush; XAML child content becomes IconElement.
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace Tools.DesignSystem.Boxes
<ContentProperty("IconElement")>
Public Class IconBox

    Public Property IconElement As Object
    Public Property IconName As String
    Public Property IconFill As SolidColorBrush

End Class
End Namespace
