Namespace ImportExcel.HideTextExports
    ''' <summary>
    ''' Hides LorviLin hyperlinks in a text range and recovers them, with failures returned as
    ''' IHyperlinkRecoveryError items.
    ''' </summary>
    Public Interface ITextRangeContainer

        Function RecoverLorviLinHyperlinks() As List(Of IHyperlinkRecoveryError)

        Sub HideLorvilinHyperlinks()

    End Interface
End Namespace
