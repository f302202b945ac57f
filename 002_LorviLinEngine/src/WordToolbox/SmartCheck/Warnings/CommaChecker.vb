' Sets the comma as the sign for the comma and full-stop check, which expects a non-space before
' the comma and a standard space after it. The name and description come straight from message
' resources and do not vary with Options.Lang.
Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="CommaFullstopChecker"/>
    ''' <summary>
    ''' Check for missing commas.
    ''' </summary>
    Friend Class CommaChecker
        Inherits CommaFullstopChecker

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.Comma
        End Function

        Friend Overrides Function GetDescription() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.Comma
        End Function

        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                Return ","c
            End Get
        End Property

    End Class
End Namespace
