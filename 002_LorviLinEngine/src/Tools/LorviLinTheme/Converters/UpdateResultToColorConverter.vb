' Chooses a text brush for each UpdateResult so outcomes are color-coded: dark green for Ok, dark
' goldenrod for two cases, red for the source problems, and black otherwise. Each call builds a
' new SolidColorBrush, unlike the shared instances from the Brushes class.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media
Imports LorviLin.Engine.ImportExcel

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(UpdateResult), GetType(Brush))>
    Public Class UpdateResultToColorConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Nothing is handled before CType, which would otherwise unbox it to the enum's zero
            ' member and take that member's color.
            If value Is Nothing Then Return New SolidColorBrush(Colors.Black)
            Dim updateResult = CType(value, UpdateResult)
            Select Case updateResult
                ' Unsupported story types and date conflicts form their own dark goldenrod group,
                ' shown apart from the red source problems on the next case.
                Case UpdateResult.UnsupportedStoryType, UpdateResult.DateConflict
                    Return New SolidColorBrush(Colors.DarkGoldenrod)
                Case UpdateResult.NoSource, UpdateResult.MultipleSourcesConflict, UpdateResult.AuthorLockingInWord, UpdateResult.SingleSourceUnavailable
                    Return New SolidColorBrush(Colors.Red)
                Case UpdateResult.Ok
                    Return New SolidColorBrush(Colors.DarkGreen)
                ' Any member not listed above, and any undefined numeric value, gets black, the
                ' same as Nothing.
                Case Else
                    Return New SolidColorBrush(Colors.Black)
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
