Namespace Word.NumberToWords.Currency
    ''' <summary>
    ''' A currency whose names are the same in English and French: a main unit that takes an s in
    ''' the plural, and cents.
    ''' </summary>
    Friend MustInherit Class CentCurrency
        Implements ICurrency

        Protected Sub New(mainUnit As String)
            Me.MainUnit = mainUnit
        End Sub

        Public ReadOnly Property MainUnit As String Implements ICurrency.MainUnit

        Public ReadOnly Property MainUnitPlural As String Implements ICurrency.MainUnitPlural
            Get
                Return MainUnit & "s"
            End Get
        End Property

        Public ReadOnly Property FractionalUnit As String = "cent" Implements ICurrency.FractionalUnit

        Public ReadOnly Property FractionalUnitPlural As String = "cents" Implements ICurrency.FractionalUnitPlural
    End Class
End Namespace
