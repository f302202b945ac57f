Namespace Word.NumberToWords.Currency
    ''' <summary>
    ''' Euro names; they are the same in English and French.
    ''' </summary>
    Friend Class Euro
        Implements ICurrency

        Public ReadOnly Property MainUnit As String Implements ICurrency.MainUnit
            Get
                Return "euro"
            End Get
        End Property

        Public ReadOnly Property MainUnitPlural As String Implements ICurrency.MainUnitPlural
            Get
                Return "euros"
            End Get
        End Property

        Public ReadOnly Property FractionalUnit As String Implements ICurrency.FractionalUnit
            Get
                Return "cent"
            End Get
        End Property

        Public ReadOnly Property FractionalUnitPlural As String Implements ICurrency.FractionalUnitPlural
            Get
                Return "cents"
            End Get
        End Property
    End Class
End Namespace
