' Lets any UIElement carry an icon geometry and a corner radius as attached values for a button
' template to bind to. Each Set/Get pair only writes or reads the element's dependency property
' store.
Imports System.Windows
Imports System.Windows.Media

Namespace Tools.LorviLinTheme
Public Class ButtonAttachedProperties

    ''' <summary>
    ''' Registered without metadata, so an element that never sets it reads Nothing.
    ''' </summary>
    Public Shared ReadOnly IconPathProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("IconPath", GetType(Geometry), GetType(ButtonAttachedProperties))

    Public Shared Sub SetIconPath(element As UIElement, value As Geometry)
        element.SetValue(IconPathProperty, value)
    End Sub

    Public Shared Function GetIconPath(element As UIElement) As Geometry
        Return element.GetValue(IconPathProperty)
    End Function


    ''' <summary>
    ''' No metadata here either, so an unset element reads a CornerRadius of zero on every corner.
    ''' </summary>
    Public Shared ReadOnly CornerRadiusProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("CornerRadius", GetType(CornerRadius), GetType(ButtonAttachedProperties))

    Public Shared Sub SetCornerRadius(element As UIElement, value As CornerRadius)
        element.SetValue(CornerRadiusProperty, value)
    End Sub

    Public Shared Function GetCornerRadius(element As UIElement) As CornerRadius
        Return element.GetValue(CornerRadiusProperty)
    End Function

End Class
End Namespace
