' Code-behind for a spinner control that exposes one SpinnerColor brush as a dependency property
' for its markup to bind.
Imports System.Windows
Imports System.Windows.Media

Namespace Tools.LorviLinTheme.Controls

	Public Partial Class LoadingSpinner

		''' <summary>
		''' The default brush is built once at registration and shared by every spinner that sets no
		''' color of its own.
		''' </summary>
		Public Shared ReadOnly SpinnerColorProperty As DependencyProperty =
			DependencyProperty.Register("SpinnerColor",
			GetType(SolidColorBrush),
			GetType(LoadingSpinner),
			New PropertyMetadata(New SolidColorBrush(MainColorsProvider.MainNormalColor)))

		Public Sub New()
			InitializeComponent()
		End Sub

		Public Property SpinnerColor As SolidColorBrush
			Get
				Return GetValue(SpinnerColorProperty)
			End Get
			Set(value As SolidColorBrush)
				SetValue(SpinnerColorProperty, value)
			End Set
		End Property

	End Class

End Namespace
