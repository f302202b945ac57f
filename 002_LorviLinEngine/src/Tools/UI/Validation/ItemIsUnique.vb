' Fails a text that already appears in the given list of existing names. The Options flags decide
' whether the comparison is case-sensitive.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Controls

Namespace Tools.UI.Validation

    ''' <summary>
    ''' Validation Rule to check uniqueness.
    ''' </summary>
    Public Class ItemIsUnique
        Implements IValidationRule

        <Flags>
        Public Enum Options
            IgnoreCase = 1
        End Enum

        ''' <summary>
        ''' The list is kept by reference, so later changes to it are seen by the validations that
        ''' follow.
        ''' </summary>
        Private ReadOnly _items As IList(Of String)
        Private ReadOnly _errorMessage As String
        Private ReadOnly _options As Options

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="items"></param>
        ''' <param name="errorMessage"></param>
        ''' <param name="options"></param>
        Public Sub New(items As IList(Of String), errorMessage As String, Optional options As Options = Nothing)
            _items = items
            _errorMessage = errorMessage
            ' Without options the value is 0, which gives a case-sensitive comparison.
            _options = options
        End Sub

        ''' <inheritdoc/>
        Public Function Validate(text As String) As ValidationResult _
            Implements IValidationRule.Validate
            Dim stringComparer As IEqualityComparer(Of String) = GetStringComparer()
            If _items.Contains(text, stringComparer) Then
                Return New ValidationResult(False, _errorMessage)
            End If
            Return ValidationResult.ValidResult
        End Function

        ''' <summary>
        ''' With existing {"Report"}, the text "report" fails when IgnoreCase is set but passes
        ''' without it. Both comparers use the invariant culture.
        ''' </summary>
        Private Function GetStringComparer() As IEqualityComparer(Of String)

            Dim ignoreCase As Boolean = _options.HasFlag(Options.IgnoreCase)
            If ignoreCase Then Return StringComparer.InvariantCultureIgnoreCase
            Return StringComparer.InvariantCulture

        End Function

    End Class

End Namespace
