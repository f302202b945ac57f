' Collapses a three-state Boolean into a plain Boolean, with a configurable result for the unset
' state.
Imports System.Globalization
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
<System.Windows.Data.ValueConversion(GetType(System.Nullable(Of Boolean)), GetType(Boolean))>
Public Class NullableBooleanConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' DirectCast unboxes both a boxed Boolean and Nothing into a Boolean?.
        Dim nullableBool = DirectCast(value, Boolean?)
        If Not nullableBool.HasValue Then
            Return UnsetStateIsTrue
        End If
        Return nullableBool.Value
    End Function

    ''' <summary>
    ''' Defaults to False, so a null value reads as unchecked unless configured otherwise.
    ''' </summary>
    Public Property UnsetStateIsTrue As Boolean = False

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function
End Class
End Namespace
