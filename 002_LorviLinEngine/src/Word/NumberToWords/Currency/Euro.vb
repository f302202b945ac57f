Namespace Word.NumberToWords.Currency
    ''' <summary>
    ''' Euro names; they are the same in English and French.
    ''' </summary>
    Friend Class Euro
        Inherits CentCurrency

        Public Sub New()
            MyBase.New("euro")
        End Sub
    End Class
End Namespace
