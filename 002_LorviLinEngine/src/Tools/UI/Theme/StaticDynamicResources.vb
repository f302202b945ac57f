Imports System.Windows
Imports System.Windows.Shapes

Namespace Tools.UI.Theme
    ''' <summary>
    ''' Lets XAML give a shape's fill as the key of a theme brush, written as a plain attribute: the
    ''' fill then follows that resource as a DynamicResource would. Other elements keep theirs.
    ''' </summary>
    Public NotInheritable Class StaticDynamicResources

        Public Shared ReadOnly SolidColorBrushProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("SolidColorBrush", GetType(String), GetType(StaticDynamicResources), New PropertyMetadata(Nothing, AddressOf OnSolidColorBrushChanged))

        Private Sub New()
        End Sub

        Public Shared Function GetSolidColorBrush(element As DependencyObject) As String
            Return CStr(element.GetValue(SolidColorBrushProperty))
        End Function

        Public Shared Sub SetSolidColorBrush(element As DependencyObject, value As String)
            element.SetValue(SolidColorBrushProperty, value)
        End Sub

        Private Shared Sub OnSolidColorBrushChanged(element As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim shape = TryCast(element, Shape)
            If shape IsNot Nothing AndAlso e.NewValue IsNot Nothing Then shape.SetResourceReference(Shape.FillProperty, e.NewValue)
        End Sub
    End Class
End Namespace
