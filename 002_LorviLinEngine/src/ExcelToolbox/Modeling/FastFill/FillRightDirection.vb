Namespace ExcelToolbox.Modeling.FastFill
    ''' <summary>
    ''' Fills the first column of the selection to the right, as far as the data of the rows beside
    ''' it go: the rows above precede it, those below follow it.
    ''' </summary>
    Public Class FillRightDirection
        Inherits FillDirectionBase

        Public Sub New()
            MyBase.New(down:=False)
        End Sub
    End Class
End Namespace
