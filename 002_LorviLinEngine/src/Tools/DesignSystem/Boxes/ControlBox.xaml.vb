' Labels one UI element; child content written inside the tag in XAML sets ControlElement.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup

Namespace Tools.DesignSystem.Boxes
<ContentProperty("ControlElement")>
Public Class ControlBox

    Public Property ControlName As String
    Public Property ControlElement As UIElement

End Class
End Namespace
