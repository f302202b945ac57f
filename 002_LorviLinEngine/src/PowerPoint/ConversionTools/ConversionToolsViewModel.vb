' Exposes the injected conversion tool view models as tabs, copied into a list once at
' construction.
Imports System.Collections.Generic
Imports LorviLin.Common.Wpf

Namespace PowerPoint.ConversionTools
	Public Class ConversionToolsViewModel
		Inherits NotifyPropertyChangedBase

		Public Sub New(conversionTools As IEnumerable(Of IConversionToolsViewModel))
			Tabs = conversionTools.ToList()
		End Sub

		Public ReadOnly Property Tabs As List(Of IConversionToolsViewModel)

	End Class
End Namespace
