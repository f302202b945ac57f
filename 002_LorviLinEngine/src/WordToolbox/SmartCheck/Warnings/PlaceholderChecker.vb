' Flags unedited placeholder words as PlaceholderWarning entries. Parse runs a Word wildcard
' search and keeps the matches isError marks as ErrorDetected, which is every match whose text is
' not null.
Imports System.Text.RegularExpressions

Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="TextCheckerBase"/>
    ''' <summary>
    ''' Check for unedited placeholders.
    ''' </summary>
    Friend Class PlaceholderChecker
        Inherits TextCheckerBase

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.Placeholder
        End Function

        Friend Overrides Function GetDescription() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.Placeholder
        End Function

        Friend Overrides Function isError(rng As WordRangeWrapper) As CheckResult
            If rng.Text Is Nothing Then
                Return CheckResult.NoError
            End If

            Return CheckResult.ErrorDetected
        End Function

        Friend Overrides Function Parse(rng As WordRangeWrapper) As List(Of IWarning)
            ' The list separator is read from Word at run time because wildcard counts such as
            ' {2,} use the regional separator, which is a semicolon in some locales.
            Dim listSeparator As String = Engine.Word.Application.International(Microsoft.Office.Interop.Word.WdInternationalIndex.wdListSeparator).ToString
            ' The pattern matches a whole word of two or more letters from x, y and z in either
            ' case, such as "XXX" or "xyz", but not "xa".
            Return (From match In rng.FindAll("<[xyzXYZ]{2" & listSeparator & "}>", True) Where isError(match) = CheckResult.ErrorDetected Select New PlaceholderWarning(Me, match)).Cast(Of IWarning).ToList
        End Function

    End Class
End Namespace
