Imports LorviLin.Engine.ExcelToolbox.Operation
Imports Xunit

Namespace Excel
    ''' <summary>
    ''' The multiply, divide and change-sign operations rewrite a cell's formula; applying the
    ''' inverse operation takes the wrapper off again instead of nesting a second one.
    ''' </summary>
    Public Class OperationFormulaTests
        <Fact>
        Public Sub AnOperationWrapsTheFormulaAndItsInverseTakesTheWrapperOff()
            Dim multiplied = FormulaOperation.Multiply("=A1+B1")
            Assert.Equal("=(A1+B1) * 1000", multiplied)
            Assert.Equal("=A1+B1", FormulaOperation.Divide(multiplied))

            Dim divided = FormulaOperation.Divide("=SUM(A1:A3)")
            Assert.Equal("=(SUM(A1:A3)) / 1000", divided)
            Assert.Equal("=SUM(A1:A3)", FormulaOperation.Multiply(divided))

            Dim negated = FormulaOperation.ChangeSign("=A1")
            Assert.Equal("=(A1) * (-1)", negated)
            Assert.Equal("=A1", FormulaOperation.ChangeSign(negated))
        End Sub

        <Fact>
        Public Sub TheSameOperationTwiceNestsAndAWrapperWrittenWithoutSpacesIsRecognised()
            Assert.Equal("=((A1) * 1000) * 1000", FormulaOperation.Multiply("=(A1) * 1000"))
            Assert.Equal("=A1", FormulaOperation.Multiply("=(A1)/1000"))
        End Sub
    End Class
End Namespace
