' Names an arbitrary element; XAML content of the tag fills ContainerElement.
Imports System.Windows.Markup

Namespace Tools.DesignSystem.Boxes
<ContentProperty("ContainerElement")>
Public Class ContainerBox

    Public Property ContainerName As String
    Public Property ContainerElement As Object

End Class
End Namespace
