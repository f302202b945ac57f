' Code-behind for a slider control exposing an integer Value, optional plus and minus buttons and
' the commands those buttons run, all as dependency properties its markup binds to. The class
' never changes Value itself; stepping it up or down is left to whatever the bound commands do.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input

Namespace Tools.LorviLinTheme.Controls

	Public Partial Class LorviLinSlider

		Public Sub New()

			' Cet appel est requis par le concepteur.
			InitializeComponent()

			' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

		End Sub

		''' <summary>
		''' Starts collapsed, so the plus and minus buttons stay hidden until a caller sets Visible.
		''' </summary>
		Public Shared ReadOnly PlusMinusButtonsVisibilityProperty As DependencyProperty =
			DependencyProperty.Register("PlusMinusButtonsVisibility",
			GetType(Visibility),
			GetType(LorviLinSlider),
			New UIPropertyMetadata(Visibility.Collapsed))

		Public Property PlusMinusButtonsVisibility As Visibility
			Get
				Return GetValue(PlusMinusButtonsVisibilityProperty)
			End Get
			Set(value As Visibility)
				SetValue(PlusMinusButtonsVisibilityProperty, value)
			End Set
		End Property

		''' <summary>
		''' Neither command has a default; a button bound to a Nothing command does nothing when
		''' pressed.
		''' </summary>
		Public Shared ReadOnly MinusButtonCommandProperty As DependencyProperty =
			DependencyProperty.Register("MinusButtonCommand",
			GetType(ICommand),
			GetType(LorviLinSlider),
			New UIPropertyMetadata())

		Public Property MinusButtonCommand As ICommand
			Get
				Return GetValue(MinusButtonCommandProperty)
			End Get
			Set(value As ICommand)
				SetValue(MinusButtonCommandProperty, value)
			End Set
		End Property

		Public Shared ReadOnly PlusButtonCommandProperty As DependencyProperty =
			DependencyProperty.Register("PlusButtonCommand",
			GetType(ICommand),
			GetType(LorviLinSlider),
			New UIPropertyMetadata())

		Public Property PlusButtonCommand As ICommand
			Get
				Return GetValue(PlusButtonCommandProperty)
			End Get
			Set(value As ICommand)
				SetValue(PlusButtonCommandProperty, value)
			End Set
		End Property

		''' <summary>
		''' Defaults to 0 with no range limit or coercion, so any bounds must be kept by the
		''' commands or the markup.
		''' </summary>
		Public Shared ReadOnly ValueProperty As DependencyProperty =
			DependencyProperty.Register("Value",
			GetType(Integer),
			GetType(LorviLinSlider),
			New UIPropertyMetadata())

		Public Property Value As Integer
			Get
				Return GetValue(ValueProperty)
			End Get
			Set(value As Integer)
				SetValue(ValueProperty, value)
			End Set
		End Property
	End Class

End Namespace
