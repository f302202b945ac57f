' Adapts a shared name validator to the IValidationRule interface, so a file name check can sit in
' a TextValidationRuleSet next to other text rules.
Imports System.Windows.Controls

Namespace Tools.UI.Validation

    Friend Class FileNameIsLegal
        Implements IValidationRule

        Private ReadOnly _fileNameValidator As LorviLin.Common.PathAndNameValidation.INameValidator

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(fileNameValidator As LorviLin.Common.PathAndNameValidation.INameValidator)
            _fileNameValidator = fileNameValidator
        End Sub

        ''' <summary>
        ''' Run Validation
        ''' </summary>
        ''' <param name="fileName"></param>
        Public Function Validate(fileName As String) As ValidationResult _
            Implements IValidationRule.Validate
            ' The name validator returns a different result type from the WPF ValidationResult. An
            ' invalid result is turned into a WPF result that carries the validator's built error
            ' message.
            Dim nameValidationResult As LorviLin.Common.PathAndNameValidation.ValidationResult = _fileNameValidator.Validate(fileName)
            If nameValidationResult.IsValid Then Return ValidationResult.ValidResult
            Dim errorMessage As String = nameValidationResult.BuildErrorMessage
            Return New ValidationResult(False, errorMessage)
        End Function

    End Class

End Namespace
