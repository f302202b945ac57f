Namespace ExcelToolbox.Modeling.SmartTrack
    ''' <summary>
    ''' Tells Excel's error values from other values and gives the text Excel shows for them.
    ''' </summary>
    Public Class FormulaErrorInterpretor
        Private Shared ReadOnly ErrorStrings As New Dictionary(Of ToStringErrorCode, String) From {
            {ToStringErrorCode.Null, "#NULL!"},
            {ToStringErrorCode.Div0, "#DIV/0!"},
            {ToStringErrorCode.Value, "#VALUE!"},
            {ToStringErrorCode.Ref, "#REF!"},
            {ToStringErrorCode.Name, "#NAME?"},
            {ToStringErrorCode.Num, "#NUM!"},
            {ToStringErrorCode.NA, "#N/A"},
            {ToStringErrorCode.GettingData, "#GETTING_DATA"},
            {ToStringErrorCode.Spill, "#SPILL!"},
            {ToStringErrorCode.Calc, "#CALC!"}
        }

        ''' <summary>
        ''' Excel hands numbers over as Double, so an Integer that is a known code is an error.
        ''' </summary>
        Public Shared Function IsXLCVErr(value As Object) As Boolean
            Return TypeOf value Is Integer AndAlso ErrorStrings.ContainsKey(CType(CInt(value), ToStringErrorCode))
        End Function

        ''' <summary>
        ''' Nothing when the value is no error.
        ''' </summary>
        Public Shared Function ErrorStringIfAny(value As Object) As String
            If Not IsXLCVErr(value) Then Return Nothing
            Return ErrorStrings(CType(CInt(value), ToStringErrorCode))
        End Function
    End Class
End Namespace
