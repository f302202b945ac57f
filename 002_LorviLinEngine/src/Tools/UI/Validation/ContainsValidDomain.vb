' Validation rule that pulls the domain out of the input text with PathHelper and passes only when
' that domain is valid. Otherwise it fails with the message given at construction.
Imports System.Windows.Controls
Imports LorviLin.Common.Helpers

Namespace Tools.UI.Validation
Friend Class ContainsValidDomain
    Implements IValidationRule

    Private ReadOnly _errorMessage As String

    Public Sub New(errorMessage As String)
        _errorMessage = errorMessage
    End Sub

    Public Function Validate(text As String) As ValidationResult Implements IValidationRule.Validate
        Dim domain = PathHelper.GetDomainFromUrl(text)
        If PathHelper.IsValidDomain(domain) Then
            Return ValidationResult.ValidResult
        Else
            Return New ValidationResult(False, _errorMessage)
        End If
    End Function
End Class
End Namespace
