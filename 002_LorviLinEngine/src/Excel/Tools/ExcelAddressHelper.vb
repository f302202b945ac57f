Namespace Excel.Tools
    ''' <summary>
    ''' Excel column letters: column 1 is A, 26 is Z, 27 is AA.
    ''' </summary>
    Public NotInheritable Class ExcelAddressHelper
        Private Sub New()
        End Sub

        Public Shared Function IndexToColumn(index As Integer) As String
            If index < 1 Then Throw New ArgumentOutOfRangeException(NameOf(index), index, "Excel columns start at 1.")
            Dim letters = String.Empty
            While index > 0
                Dim remainder = (index - 1) Mod 26
                letters = ChrW(AscW("A"c) + remainder) & letters
                index = (index - 1) \ 26
            End While
            Return letters
        End Function
    End Class
End Namespace
