Namespace Word.NumberToWords.Currency
    ''' <summary>
    ''' Dollar names; they are the same in English and French.
    ''' </summary>
    Friend Class Dollar
        Inherits CentCurrency

        Public Sub New()
            MyBase.New("dollar")
        End Sub
    End Class
End Namespace
