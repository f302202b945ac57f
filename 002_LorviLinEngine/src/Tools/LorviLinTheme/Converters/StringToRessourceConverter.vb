' Looks up an icon by key in a fixed XAML resource dictionary, letting a bound string choose which
' icon is shown.
Imports System.Windows

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    Public Class StringToRessourceConverter
        Implements Data.IValueConverter

#Region "Const"

        ''' <summary>
        ''' An assembly-relative component path to the icon dictionary. Loading fails if it does not
        ''' match where that file is compiled into the assembly.
        ''' </summary>
        Private Const IconResourcePath As String = "/Jalbera.LorviLin.Engine;component/Tools/LorviLinTheme/Icons.xaml"

#End Region

#Region "Public methods"

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            ' DirectCast accepts only a String or Nothing. A null or empty key returns Nothing
            ' without loading the dictionary.
            Dim iconRessourceName As String = DirectCast(value, String)
            If String.IsNullOrEmpty(iconRessourceName) Then Return Nothing
            ' A new dictionary is created and its Source loaded on every call, so each conversion
            ' reads the file again and returns resources from that fresh instance.
            Dim resourceDictionary = New ResourceDictionary() With {
                .Source = New Uri(IconResourcePath, UriKind.RelativeOrAbsolute)
            }
            ' An unknown key makes the indexer return Nothing rather than throw.
            Return resourceDictionary(iconRessourceName)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

#End Region

    End Class
End Namespace
