' Chooses text decorations from an UpdateResult. Each of the six listed non-Ok results is
' underlined, Ok has its own return, and any other value gets an empty decoration collection.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports LorviLin.Engine.ImportExcel

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(UpdateResult), GetType(TextDecorationCollection))>
    Public Class UpdateResultToUnderlineConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' CType unboxes Nothing to the enum member with value zero, so a missing value is
            ' handled as that member.
            Dim updateResult = CType(value, UpdateResult)
            Select Case updateResult
                Case UpdateResult.Ok
                    Return Color.Black
                Case UpdateResult.UnsupportedStoryType, UpdateResult.DateConflict, UpdateResult.NoSource, UpdateResult.MultipleSourcesConflict, UpdateResult.AuthorLockingInWord, UpdateResult.SingleSourceUnavailable
                    ' The same shared TextDecorations.Underline collection is returned for every
                    ' one of these results.
                    Return TextDecorations.Underline
            End Select

            ' Values matching no case, including undefined numbers, get a new empty collection,
            ' which means no decoration.
            Return New TextDecorationCollection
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
