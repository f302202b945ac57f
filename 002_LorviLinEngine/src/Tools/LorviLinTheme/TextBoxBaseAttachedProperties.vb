' Tracks a last known cursor position per element and broadcasts each update through one shared
' event; the value is 0 until set.
Imports System.Windows

Namespace Tools.LorviLinTheme
Public Class TextBoxBaseAttachedProperties

    Public Delegate Sub CursorPositionChangedEventHandler(textBoxBase As UIElement, newCursorPosition As Integer)

    ''' <summary>
    ''' Shared, so a handler hears changes from every element and must tell them apart by the
    ''' textBoxBase argument.
    ''' </summary>
    Public Shared Event CursorPositionChanged As CursorPositionChangedEventHandler

    Public Shared ReadOnly LastKnownCursorPositionProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("LastKnownCursorPosition", GetType(Integer), GetType(TextBoxBaseAttachedProperties),
                                            New PropertyMetadata(0))

    Public Shared Sub SetLastKnownCursorPosition(element As UIElement, value As Integer)
        element.SetValue(LastKnownCursorPositionProperty, value)
        ' Raised on every call, even when the value is unchanged; a binding or a direct SetValue
        ' updates the property without raising it.
        RaiseEvent CursorPositionChanged(element, value)
    End Sub

    Public Shared Function GetLastKnownCursorPosition(element As UIElement) As Integer
        Return element.GetValue(LastKnownCursorPositionProperty)
    End Function

End Class
End Namespace
