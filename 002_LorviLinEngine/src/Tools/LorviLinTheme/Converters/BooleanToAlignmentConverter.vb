' Maps a Boolean to one of two HorizontalAlignment values stored on the converter instance. Each
' declared instance can therefore pair true and false with its own alignments.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Boolean), GetType(HorizontalAlignment))>
    Public Class BooleanToAlignmentConverter
        Implements IValueConverter

#Region "Public Properties"

        ''' <summary>
        ''' Returned when the value converts to True. If it is never set, it keeps the enum's zero
        ''' value, Left.
        ''' </summary>
        Public Property ValueForTrue() As HorizontalAlignment

        Public Property ValueForFalse() As HorizontalAlignment

#End Region

#Region "Public methods"

        ''' <summary>
        ''' CBool(Nothing) is False, so a Nothing value selects ValueForFalse. A value CBool cannot
        ''' convert throws instead of picking either alignment.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

            ' Return the appropriate value
            If CBool(value) Then
                Return Me.ValueForTrue
            Else
                Return Me.ValueForFalse
            End If
        End Function

        ''' <summary>
        ''' Returning Nothing means a two-way binding writing back from the target receives Nothing
        ''' rather than a Boolean.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Nothing

        End Function

#End Region

    End Class
End Namespace
