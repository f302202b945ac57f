' Wraps a DTO of language-keyed texts. It renders the text in a preferred language, falling back
' to the "int" entry, and tidies the result. It also compares the texts against a plain string,
' either exactly or on the sector part before " / " only. The summary filter uses this comparison
' to score summaries of qualifications.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports LorviLin.Common
Imports LorviLin.Common.Extensions

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
    Public Class MultiLanguageString
        Implements IMultiLanguageString

        Private ReadOnly _multiLanguageStringDTO As MultiLanguageStringDTO
        Public Const SectorAndServiceSeparator As String = " / "


        ''' <summary>
        ''' Each access builds a new instance over an empty DTO. ToString then yields an empty
        ''' string, and both match methods yield False because Any finds no pair.
        ''' </summary>
        Public Shared ReadOnly Property Empty As MultiLanguageString
            Get
                Return New MultiLanguageString(New MultiLanguageStringDTO())
            End Get
        End Property

        Public Sub New(multiLanguageStringDTO As MultiLanguageStringDTO)
            _multiLanguageStringDTO = multiLanguageStringDTO
        End Sub

        Public Overloads Function ToString(preferedLanguage As String) As String Implements IMultiLanguageString.ToString
            Return GetInPreferedLanguage(preferedLanguage)
        End Function

        Public Function MatchesInOneLanguage(value As String) As Boolean Implements IMultiLanguageString.MatchesInOneLanguage
            ' Returns True if the text in any language equals value after normalization.
            ' Whitespace is removed and trailing slashes are dropped, so "Energy / Oil" and
            ' "Energy/Oil/" compare equal.
            Return _multiLanguageStringDTO.Any(Function(pair) AreEquals(pair.Value, value))
        End Function

        Public Function PartiallyMatchesInOneLanguage(value As String) As Boolean Implements IMultiLanguageString.PartiallyMatchesInOneLanguage

            Dim sanitizedValueToLookFor As String = TruncateAndNormalizeForPartialMatch(value)

            ' Without this guard, an empty search value would equal any empty language text, since
            ' both normalize to an empty string.
            If String.IsNullOrEmpty(sanitizedValueToLookFor) Then
                Return False
            End If

            ' Both sides are cut to the sector before " / ". For example, a stored "Energy / Wind"
            ' partially matches "Energy / Solar" or plain "Energy".
            Return _multiLanguageStringDTO.Any(Function(pair) AreEquals(TruncateAndNormalizeForPartialMatch(pair.Value), sanitizedValueToLookFor))
        End Function


        Private Shared Function AreEquals(valueInLanguage As String, value As String) As Boolean
            Return String.Equals(NormalizeForMatch(valueInLanguage), NormalizeForMatch(value))
        End Function

        ''' <summary>
        ''' Null or empty input becomes an empty string, so a missing text equals another missing
        ''' text.
        ''' </summary>
        Private Shared Function NormalizeForMatch(value As String) As String
            If String.IsNullOrEmpty(value) Then Return String.Empty

            Dim result As String = StringsExtensions.GetNormalizedString(value)

            result = Regex.Replace(result, "\s", "")
            result = result.TrimEnd("/"c)

            Return result
        End Function

        Private Shared Function TruncateAndNormalizeForPartialMatch(value As String) As String
            If String.IsNullOrEmpty(value) Then Return String.Empty

            'In case of partial match, only the sector is compared
            'Standing the rule "Service / Sector".
            Dim indexSeparator As Integer = value.IndexOf(SectorAndServiceSeparator)

            ' IndexOf returns -1 when there is no separator and 0 when the text starts with it;
            ' either way the whole value is compared. For "Energy / Wind" the index is 6 and the
            ' sector is "Energy".
            If indexSeparator <= 0 Then
                Return NormalizeForMatch(value)
            End If

            Dim sectorName As String = value.Substring(0, indexSeparator)
            Return NormalizeForMatch(sectorName)
        End Function

        Private Function GetInPreferedLanguage(preferedLanguage As String) As String
            Dim result As String = String.Empty

            If _multiLanguageStringDTO.ContainsKey(preferedLanguage) Then
                result = _multiLanguageStringDTO(preferedLanguage)
            End If

            ' The "int" entry is used when the preferred language is absent or its text is empty.
            ' If neither exists, the result stays empty.
            If String.IsNullOrEmpty(result) AndAlso _multiLanguageStringDTO.ContainsKey("int") Then
                result = _multiLanguageStringDTO("int")
            End If

            Return FormatIfCarriageReturnFollowedByDash(CapitalizeFirstLetter(Trim(result)))
        End Function

        Private Shared Function CapitalizeFirstLetter(input As String) As String

            If String.IsNullOrEmpty(input) Then
                Return input
            End If

            If input.Length = 1 Then
                Return input.ToUpper()
            End If

            ' Only the first character is uppercased; the rest keeps its case, so "oil and gas"
            ' becomes "Oil and gas".
            Return input.First().ToString().ToUpper() & input.Substring(1)
        End Function

        Private Shared Function FormatIfCarriageReturnFollowedByDash(input As String) As String
            ' Rewrites a line break followed by a dash and a character into CRLF plus the dash.
            ' For example, "a\n-b" becomes "a\r\n-b". A dash at the very end is left unchanged.
            Return Regex.Replace(input, "(\r|\n|\r\n)-(.)", vbCrLf + "-$2")
        End Function
    End Class
End Namespace
