Namespace ExcelToolbox.Modeling.FastFill
    ''' <summary>
    ''' Fills the first row of the selection down, as far as the data of the columns beside it go:
    ''' the columns to the left precede it, those to the right follow it.
    ''' </summary>
    Public Class FillDownDirection
        Inherits FillDirectionBase

        Public Sub New()
            MyBase.New(down:=True)
        End Sub
    End Class
End Namespace
