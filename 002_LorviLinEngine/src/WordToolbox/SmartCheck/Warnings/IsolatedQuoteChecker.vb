Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="QuotesLanguageChecker"/>
    ''' <summary>
    ''' Check for isolated quotes (one opening or closing quotation mark with no equivalent).
    ''' </summary>
    Friend Class IsolatedQuoteChecker
        Inherits QuotesLanguageChecker


        ''' <summary>
        ''' Only the description is specific here; the name and the detection come from
        ''' QuotesLanguageChecker.
        ''' </summary>
        Friend Overrides Function GetDescription() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.IsolatedQuote
        End Function
    End Class
End Namespace
