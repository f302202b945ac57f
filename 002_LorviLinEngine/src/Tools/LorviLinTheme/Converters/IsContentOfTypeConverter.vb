' Tests whether a bound object's runtime type equals a configured type.
Imports System.Globalization
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
Public Class IsContentOfTypeConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return False
        End If
        Dim objType As Type = value.GetType()
        ' Exact type equality: instances of subclasses of ClassType give False, and a null
        ' ClassType never matches.
        Return (objType = ClassType)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function

    Public Property ClassType As Type
End Class
End Namespace
