Namespace ImportExcel.HideTextExports
    ''' <summary>
    ''' One failure returned by ITextRangeContainer.RecoverLorviLinHyperlinks, with its message and
    ''' original contents.
    ''' </summary>
    Public Interface IHyperlinkRecoveryError
        Function GetErrorMessage() As String

        Function GetOriginalContents() As List(Of String)
    End Interface
End Namespace
