' Shortens a full name for compact display. Names of up to five characters are kept, names without
' separators are kept whole, and longer multi-part names become their initials. Any exception
' inside Convert is logged and turned into an empty string, so the binding receives text instead
' of an error.
Imports System.Globalization
Imports System.Windows.Data
Imports LorviLin.Common.Logging

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(String), GetType(String))>
    Public Class FullNameToShortNameConverter
        Implements IValueConverter

#Region "Const"

        ''' <summary>
        ''' The length at or under which the name is returned unchanged. For example, "Ann B" has
        ''' five characters and stays as is.
        ''' </summary>
        Private Const MaximumLengthWithoutShortening As Integer = 5

#End Region

#Region "Shared readonly fields"

        ''' <summary>
        ''' Space, hyphen and apostrophe all split name parts. For example, "Jean-Luc O'Neil" splits
        ''' into Jean, Luc, O and Neil and becomes "JLON".
        ''' </summary>
        Private Shared ReadOnly Separators As Char() = {" "c, "-"c, "'"c}

#End Region

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Try
                Dim fullNameToShorten As String = TryCast(value, String)
                ' A Nothing or non-string value leaves fullNameToShorten as Nothing. Reading
                ' Length then throws into the Catch, which returns an empty string.
                If fullNameToShorten.Length <= MaximumLengthWithoutShortening Then
                    ' Enough to be printed
                    Return fullNameToShorten
                End If
                ' Split into first name and last name
                Dim firstAndLastNames = fullNameToShorten.Split(Separators)
                ' With no separator the whole name is returned, so "Alexander" is kept in full
                ' even though it is longer than five characters.
                If firstAndLastNames.Count = 1 Then Return firstAndLastNames.First
                Return TakeInitials(firstAndLastNames)
            Catch ex As Exception
                Log.Error($"{NameOf(FullNameToShortNameConverter)} failed", ex)
                Return String.Empty
            End Try

        End Function

        Private Shared Function TakeInitials(firstAndLastNames As IEnumerable(Of String)) As String
            ' Adjacent separators produce empty parts, and these are skipped before each first
            ' character is taken. For example, "Mary  Ann" gives "MA".
            Return String.Concat(firstAndLastNames.Where(Function(name) Not String.IsNullOrEmpty(name)).Select(Function(name) name.First.ToString))
        End Function

        ''' <summary>
        ''' Nothing is returned, so writing back has no meaningful value.
        ''' </summary>
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Nothing
        End Function

#End Region

    End Class
End Namespace
