' Checks full stops with the comma and full-stop surrounding rules, narrowed in two ways. Parse
' searches with a Word wildcard pattern, and isError clears errors that fall in a paragraph's
' first word.
Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="CommaFullstopChecker"/>
    ''' <summary>
    ''' Check for missing fullstop. (and abbreviations with points)
    ''' </summary>
    Friend Class FullStopChecker
        Inherits CommaFullstopChecker

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.FullStop
        End Function

        Friend Overrides Function GetDescription() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.FullStop
        End Function

        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                Return "."c
            End Get
        End Property

        Friend Overrides Function Parse(r As WordRangeWrapper) As List(Of IWarning)
            Dim lst As New List(Of IWarning)
            ' With wildcards on, the pattern matches a dot between a character that is not an
            ' uppercase letter and one that is not a lowercase letter. "end.Next" matches, while
            ' "U.S" is skipped because the dot follows U and "e.g" is skipped because g follows
            ' the dot.
            For Each rng In r.FindAll("([!A-Z]).([!a-z])", True)
                If isError(rng) = CheckResult.ErrorDetected AndAlso Not rng.HasFields Then
                    lst.Add(Create(rng))
                End If
            Next
            Return lst
        End Function

        Friend Overrides Function isError(rng As WordRangeWrapper) As CheckResult
            Dim err = MyBase.isError(rng)
            ' Only an ErrorDetected result is cleared here; NoError and UnexpectedBehaviour pass
            ' through unchanged.
            If err = CheckResult.ErrorDetected AndAlso rng.IsInFirstWordOfParagraph Then
                Return CheckResult.NoError
            Else
                Return err
            End If
        End Function

    End Class
End Namespace
