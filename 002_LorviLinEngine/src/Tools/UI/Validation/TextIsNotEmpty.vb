' Fails a text that is Nothing or empty, using the given message. Whitespace-only text, such as a
' single space, passes.
Imports System
Imports System.Windows.Controls

Namespace Tools.UI.Validation

    Friend Class TextIsNotEmpty
        Implements IValidationRule

        Private ReadOnly _errorMessage As String

        Public Sub New(errorMessage As String)
            _errorMessage = errorMessage
        End Sub

        Public Function Validate(text As String) As ValidationResult _
            Implements IValidationRule.Validate
            If String.IsNullOrEmpty(text) Then
                Return New ValidationResult(False, _errorMessage)
            End If
            Return ValidationResult.ValidResult
        End Function

    End Class

End Namespace
