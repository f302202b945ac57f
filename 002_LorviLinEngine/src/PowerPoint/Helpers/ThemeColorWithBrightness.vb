Imports Microsoft.Office.Core

Namespace PowerPoint.Helpers
	''' <summary>
	''' Holds a theme color with brightness adjustment.
	''' </summary>
	Public Class ThemeColorWithBrightness

		Public ReadOnly Property ColorSchemeIndex As MsoThemeColorSchemeIndex
		Public ReadOnly Property Brightness As Single
		Public ReadOnly Property Ole As Integer

		''' <summary>
		''' Initializes the theme color with brightness adjustment.
		''' </summary>
		Public Sub New(colorSchemeIndex As MsoThemeColorSchemeIndex, brightness As Single, ole As Integer)
			' Read-only properties are set through their backing fields, so values are fixed after
			' construction.
			_ColorSchemeIndex = colorSchemeIndex
			_Brightness = brightness
			' Ole is stored as given and is not checked against the index and brightness.
			_Ole = ole
		End Sub
	End Class
End Namespace
