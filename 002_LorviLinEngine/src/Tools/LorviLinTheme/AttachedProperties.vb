Imports System.Windows

Namespace Tools.LorviLinTheme
''' <summary>
''' Attached corner radius that a window's template can round its border with.
''' </summary>
Public Class AttachedProperties

    ''' <summary>
    ''' When unset, the radius is zero on every corner.
    ''' </summary>
    Public Shared ReadOnly ExtraCornerRadiusProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("ExtraCornerRadius", GetType(CornerRadius), GetType(AttachedProperties))

    Public Shared Sub SetExtraCornerRadius(element As UIElement, value As CornerRadius)
        element.SetValue(ExtraCornerRadiusProperty, value)
    End Sub

    Public Shared Function GetExtraCornerRadius(element As UIElement) As CornerRadius
        Return element.GetValue(ExtraCornerRadiusProperty)
    End Function

End Class
End Namespace
