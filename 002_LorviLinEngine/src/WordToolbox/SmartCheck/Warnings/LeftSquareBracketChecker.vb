' Applies the standard-space-before check to the left square bracket, so "text [note]" fits and
' "text[note]" is flagged. Create wraps each flagged range in a StandardSpaceBeforeWarning. The
' Imports lets Messages be named without its namespace.
Imports LorviLin.Common.Language

Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="StandardSpaceBeforeChecker"/>
    ''' <summary>
    ''' Check for standard space before left square brackets.
    ''' </summary>
    Friend Class LeftSquareBracketChecker
        Inherits StandardSpaceBeforeChecker

        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                Return "["c
            End Get
        End Property

        Friend Overrides Function GetName() As String
            Return Messages.Instance.SmartCheck.WarningName.LeftSquareBracket
        End Function

        Friend Overrides Function GetDescription() As String
            Return Messages.Instance.SmartCheck.WarningDescription.LeftSquareBracket
        End Function

        Protected Overrides Function Create(r As WordRangeWrapper) As FixableTextWarningBase
            Return New StandardSpaceBeforeWarning(Me, r)
        End Function
    End Class
End Namespace
