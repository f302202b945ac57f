' Turns a Boolean binding value into a Thickness. False always gives a zero margin, and true gives
' a margin read from the converter parameter as a comma-separated list of integers.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Boolean), GetType(Thickness))>
    Public Class BoolToMarginConverter
        Implements IValueConverter

#Region "Public methods"

        ''' <summary>
        ''' CBool(Nothing) is False, so an unset value gets a zero margin without the parameter ever
        ''' being read. Values that CBool cannot convert throw.
        ''' </summary>
        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

            ' Check value
            If CBool(value) = False Then Return New Thickness(0)

            ' Parse parameter string to get margin value
            Dim marginInts = CStr(parameter).Split(","c)
            ' The parameter is expected to hold four integers in Thickness order: left, top,
            ' right, bottom. For example, "4,2,4,0" gives Thickness(4,2,4,0), and CInt throws on
            ' any part that is not numeric.
            Dim marginValues = From stringValue As String In marginInts
                               Select CInt(stringValue)

            ' Create new Thickness object with margin value
            Return New Thickness(marginValues(0), marginValues(1), marginValues(2), marginValues(3))
        End Function

        ''' <summary>
        ''' Only forward conversion exists, so a binding that writes back gets
        ''' NotSupportedException.
        ''' </summary>
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

#End Region

    End Class
End Namespace
