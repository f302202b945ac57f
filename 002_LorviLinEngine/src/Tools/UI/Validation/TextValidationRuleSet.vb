' Runs a fixed collection of text rules and reports every failure message, not only the first. The
' shared factory assembles the usual rules for naming an item: a legal-file-name check and a
' uniqueness check against existing names.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Controls
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.PathAndNameValidation

Namespace Tools.UI.Validation

    ''' <summary>
    ''' Validation rule for texts
    ''' </summary>
    Public Class TextValidationRuleSet
        Implements ITextValidationRuleSet

        Private ReadOnly _rules As ICollection(Of IValidationRule)

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(rules As ICollection(Of IValidationRule))
            _rules = rules
        End Sub

        ''' <summary>
        ''' Build Validation Rule for user inputed file name
        ''' </summary>
        Public Shared Function CreateItemNameValidationRuleSet(nameValidator As INameValidator,
                                                                items As IList(Of String),
                                                                duplicateErrorMessage As String,
                                                                Optional unicityOptions As ItemIsUnique.Options = ItemIsUnique.Options.IgnoreCase) _
            As TextValidationRuleSet
            ' Rule order sets message order. A name that is both illegal and a duplicate yields
            ' the file name message first, then the duplicate message. Uniqueness ignores case
            ' unless other options are passed.
            Return New TextValidationRuleSet(
                {
                    New FileNameIsLegal(nameValidator),
                    New ItemIsUnique(items, duplicateErrorMessage, unicityOptions)
                })
        End Function

        ''' <summary>
        ''' Groups all validation rules in one place
        ''' </summary>
        Public Function GetErrors(value As String) As IList(Of String) _
            Implements ITextValidationRuleSet.GetErrors
            ' Every rule is run on the value, and an empty list means the text is valid.
            Return _rules.[Select](Function(rule) rule.Validate(value)).
               Where(Function(result) Not result.IsValid).
               Select(Function(result) result.ErrorContent.ToString()).
               ToList()
        End Function

    End Class

End Namespace
