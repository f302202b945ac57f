Option Explicit On
Option Strict Off
Option Infer On

Imports System.Windows.Media.Animation
Imports System.Windows.Controls.Primitives

Namespace Settings.Views

	''' <summary>
	''' Interaction logic for PreviewTab.xaml
	''' </summary>
	Public Class PreviewTab

#Region "Initialization"

		''' <summary>
		''' Public constructor
		''' </summary>
		Public Sub New()

			InitializeComponent()

		End Sub

#End Region

	End Class

End Namespace
