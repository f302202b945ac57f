' Reports whether an enum value has a given flag set, for checkbox-style bindings.
Imports System.Globalization
Imports System.Windows.Data


Namespace Tools.LorviLinTheme.Converters
<System.Windows.Data.ValueConversion(GetType(Object), GetType(Boolean))>
Public Class EnumFlagActiveToBooleanConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Both the value and the parameter must be exactly of EnumType; anything else, including
        ' null, gives False rather than throwing.
        If value Is Nothing OrElse parameter Is Nothing OrElse value.GetType() <> EnumType OrElse parameter.GetType() <> EnumType Then
            Return False
        End If

        Dim enumValue = TryCast(value, [Enum])
        Dim targetFlag = TryCast(parameter, [Enum])

        ' HasFlag tests that every bit of the parameter is set. Read|Write with Write gives True,
        ' and a zero-valued flag is always True.
        Return enumValue.HasFlag(targetFlag)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function

    Public Property EnumType As Type
End Class
End Namespace
