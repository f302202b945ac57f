' Validates one text value against a rule set and keeps the resulting messages. Validate replaces
' the whole error list, then raises ErrorsChanged, so subscribers read HasErrors or GetErrors
' after the event fires.
Imports System.ComponentModel
Imports LorviLin.Engine.Tools.UI.Validation

Namespace Tools.LorviLinTheme.Controls.Validation

	Public Class SingleDataValidation
		Implements IDataValidation

		Private ReadOnly Property ValidationRules As ITextValidationRuleSet

		Private _errors As IList(Of String) = New List(Of String)

		Public Sub New(validationRules As ITextValidationRuleSet)
			Me.ValidationRules = validationRules
		End Sub

		Public ReadOnly Property HasErrors As Boolean Implements IDataValidation.HasErrors
			Get
				Return _errors.Any()
			End Get
		End Property

		Public Function GetErrors() As IList(Of String) Implements IDataValidation.GetErrors
			Return _errors
		End Function

		Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements IDataValidation.ErrorsChanged

		Public Sub Validate(value As String) Implements IDataValidation.Validate
			' Replaces the list outright and raises the event even when the errors are unchanged.
			_errors = ValidationRules.GetErrors(value)
			RaiseErrorsChangedEvent()
		End Sub

		Private Sub RaiseErrorsChangedEvent()
			' An empty property name marks the change as covering the whole object rather than one
			' property.
			RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(""))
		End Sub

	End Class

End Namespace
