Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Excel
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.SmartTrack

    ''' <summary>
    ''' Display text, Excel error code and array flag for a node. An ErrorCode of 0 means no error
    ''' was recorded.
    ''' </summary>
    Public Class NodeValue
        Private _errorCode As Integer
        Private _displayValue As String
        Private _isArray As Boolean

        Public ReadOnly Property ErrorCode As Integer
            Get
                Return _errorCode
            End Get
        End Property

        Public ReadOnly Property DisplayValue As String
            Get
                Return _displayValue
            End Get
        End Property

        Public ReadOnly Property IsArray As Boolean
            Get
                Return _isArray
            End Get
        End Property

        Public Sub ComputeFromRange(range As Range)
            'Try to get value quickly (Excel side)
            Dim val As Object = range.TryGetValue()

            'No value was found quickly, this means the range is Nothing or an array
            If val Is Nothing Then
                _displayValue = ""
            ElseIf TypeOf val Is Array Then
                _isArray = True
                _displayValue = ""

                'We could get the value through Excel, so now we can work on VBA side
            Else
                ' Excel errors arrive as CVErr integers. The code is kept so that child nodes can
                ' compare their own error against it.
                If FormulaErrorInterpretor.IsXLCVErr(val) Then _errorCode = CInt(val)

                'Compute displayValue
                Dim visibilityDetail = RangeVisibilitySwitcher.EnsureVisibility(range)
                ' The text is read while the range is temporarily visible. Visibility is restored
                ' even if reading fails.
                Try
                    _displayValue = range.TextWithAutofit()
                Finally
                    visibilityDetail.RestoreVisibility()
                End Try
            End If
        End Sub

        Public Sub ComputeFromFormula(formula As String, worksheet As Worksheet, parentValue As NodeValue)
            Try
                Dim val As Object = ExcelEvaluateWrapper(worksheet, formula)
                ' Evaluate returns a Range for references and an array for multi-value results.
                ' Anything else is a scalar or an error.
                Dim rng As Range = TryCast(val, Range)
                If rng IsNot Nothing Then
                    ComputeFromRange(rng)
                ElseIf TypeOf val Is Array Then
                    _isArray = True
                    _displayValue = ""
                Else
                    Dim errorString As String = FormulaErrorInterpretor.ErrorStringIfAny(val)

                    If Not String.IsNullOrEmpty(errorString) Then
                        _errorCode = CInt(val)
                        'Error propagation from parent. We don't want error messages which are too verbose
                        If _errorCode = parentValue.ErrorCode Then _displayValue = parentValue.DisplayValue Else _displayValue = errorString
                    Else
                        _displayValue = CStr(val)
                    End If
                End If
            Catch
                ' Any evaluation failure leaves an empty value with no error code.
                _errorCode = 0
                _displayValue = ""
            End Try
        End Sub

        'The value was tested with validatedFormula:
        'A2, AB4, A105, A1:B3, A:C, 4:5, $A$3, Sheet1!A1:B2, [Book2.xlsx]Sheet3!A3, TOTO1, GlobalTOTO, Plouf, A128513, XFD1048576
        Private Shared Function ExcelEvaluateWrapper(worksheet As Worksheet, formula As String) As Object
            ' Evaluate reads the text according to the current reference style, so R1C1 is
            ' switched to A1 for the call. The recursive call takes the A1 branch, and the Finally
            ' block restores R1C1.
            If worksheet.Application.ReferenceStyle = XlReferenceStyle.xlR1C1 Then
                Try
                    worksheet.Application.ReferenceStyle = XlReferenceStyle.xlA1
                    Return ExcelEvaluateWrapper(worksheet, formula)
                Finally
                    worksheet.Application.ReferenceStyle = XlReferenceStyle.xlR1C1
                End Try
            Else
                ' Formulas longer than 255 characters are not evaluated; "{...}" is shown instead.
                If formula.Length > 255 Then Return "{...}"

                Return worksheet.Evaluate(formula)
            End If
        End Function

    End Class

End Namespace
