' Text box view model that stores its text, validates every new value as it is set and remembers
' the start value to tell whether the text was changed.
Namespace Tools.LorviLinTheme.Controls

	Public Class TextBoxViewModel
		Inherits TextBoxViewModelWithValidationBase

		Private ReadOnly _initialValue As String

		Public Sub New(Optional dataValidation As Validation.IDataValidation = Nothing,
					   Optional startValue As String = "",
					   Optional label As String = Nothing,
					   Optional maxTextLength As Integer = 0,
					   Optional shouldFocusAndSelectTextBox As Boolean = False)
			MyBase.New(dataValidation, label, maxTextLength)
			' Writes the field, not the property, so the start value is neither validated nor
			' announced during construction.
			_text = startValue
			_initialValue = Text
			Me.ShouldFocusAndSelectTextBox = shouldFocusAndSelectTextBox
		End Sub

		Private _text As String

		Public Overrides Property Text As String
			Get
				Return _text
			End Get
			Set(value As String)
				_text = value
				Validate(_text)
				NotifyPropertyChanged("Text")
			End Set
		End Property

		Public Property ShouldFocusAndSelectTextBox As Boolean

		Public ReadOnly Property HasValueChanged As Boolean
			Get
				Return _initialValue <> Text
			End Get
		End Property

		''' <summary>
		''' If(value, Text) uses Text only when value is Nothing, so an empty string is validated as
		''' given.
		''' </summary>
		Public Sub Validate(Optional value As String = Nothing)
			MyBase.Validate(If(value, Text))
		End Sub

	End Class

End Namespace
