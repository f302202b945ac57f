' Picks a shared brush from the Brushes class for each ChangeType value, so entries get one color
' per kind of change. Any value not listed falls back to black.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media
Imports LorviLin.Common.RepositoryManagement

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(ChangeType), GetType(SolidColorBrush))>
    Public Class GitStatusToColorConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' CType from Object unboxes the value, so Nothing becomes the enum member with value
            ' zero before the Select runs.
            Dim changeType = CType(value, ChangeType)
            Select Case changeType
                Case ChangeType.Added
                    Return Brushes.Green
                Case ChangeType.Deleted
                    Return Brushes.Blue
                Case ChangeType.Modified
                    Return Brushes.Red
                ' This covers any ChangeType member not listed above as well as undefined numeric
                ' values.
                Case Else
                    Return Brushes.Black
            End Select
        End Function

        ''' <summary>
        ''' Only forward conversion exists, so writing back throws NotSupportedException.
        ''' </summary>
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

#End Region

    End Class
End Namespace
