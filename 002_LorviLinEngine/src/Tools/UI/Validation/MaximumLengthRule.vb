' Fails a text longer than the given maximum. With a maximum of 10, a 10-character text passes and
' an 11-character text fails.
Imports System.Windows.Controls
Imports LorviLin.Engine.Tools.UI

Namespace Tools.UI.Validation

    Public Class MaximumLengthRule
        Implements IValidationRule
        Private ReadOnly _maxLength As Integer
        Private ReadOnly _errorMessage As String

        Public Sub New(maxLength As Integer, errorMessage As String)
            _maxLength = maxLength
            _errorMessage = errorMessage
        End Sub

        Public Function Validate(text As String) As ValidationResult _
            Implements IValidationRule.Validate
            ' The comparison is strict, so a length equal to the maximum is allowed.
            If text.Length > _maxLength Then
                Return New ValidationResult(False, _errorMessage)
            End If
            Return ValidationResult.ValidResult
        End Function


    End Class
End Namespace
