Imports System.Globalization

Namespace ExcelToolbox.Charts.Waterfall
    ''' <summary>
    ''' Builds formula parts for the helper cells the add-in writes (without the leading "=", so they
    ''' can be nested in larger formulas).
    ''' </summary>
    Friend Module ExcelFormulasHelper

        ''' <summary>
        ''' IF(condition, valueIfTrue, valueIfFalse). Numbers and Booleans are written as Excel reads
        ''' them whatever the culture; text is taken as a formula part (a reference or a nested
        ''' formula).
        ''' </summary>
        Public Function IfFormula(condition As String, valIfTrue As Object, valIfFalse As Object) As String
            Return $"IF({condition},{FormulaArgument(valIfTrue)},{FormulaArgument(valIfFalse)})"
        End Function

        Private Function FormulaArgument(value As Object) As String
            If TypeOf value Is Boolean Then Return If(CBool(value), "TRUE", "FALSE")
            Dim formattable = TryCast(value, IFormattable)
            If formattable IsNot Nothing Then Return formattable.ToString(Nothing, CultureInfo.InvariantCulture)
            Return If(value?.ToString(), String.Empty)
        End Function
    End Module
End Namespace
