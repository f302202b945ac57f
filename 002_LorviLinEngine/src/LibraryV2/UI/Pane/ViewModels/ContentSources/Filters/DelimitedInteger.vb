' Pairs a whole number with the culture used to display it. TryCreate removes that culture's group
' separator and parses the rest as a Long. It returns Nothing when parsing fails, for example on
' "12.5" in en-US. AsString formats the number back with "n0", so "1,234,567" becomes 1234567 and
' then "1,234,567" again.
Imports System.Globalization

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    Public Structure DelimitedInteger
        Public Shared Function TryCreate(value As String, cultureInfo As CultureInfo) As DelimitedInteger?
            Dim delimiter = cultureInfo.NumberFormat.NumberGroupSeparator
            ' Value must not be Nothing, because Replace is called on it. The shown caller checks
            ' for an empty value first.
            Dim valueWithoutDelimiters As String = value.Replace(delimiter, "")

            Dim numericValue As Long
            If Not Long.TryParse(valueWithoutDelimiters, numericValue) Then
                Return Nothing
            End If
            Return Create(numericValue, cultureInfo)
        End Function
        
        Public Shared Function Create(value As Long, cultureInfo As CultureInfo) As DelimitedInteger
            Return New DelimitedInteger(value, cultureInfo)
        End Function

        Public Function AsString() As String
            Return String.Format(_cultureInfo, "{0:n0}", _value)
        End Function

        Public Function AsInteger() As Long
            Return _value
        End Function

        Private Sub New(value As Long, cultureInfo As CultureInfo)
            _value = value
            _cultureInfo = cultureInfo
        End Sub

        Private ReadOnly _value As Long
        Private ReadOnly _cultureInfo As CultureInfo
    End Structure
End Namespace
