' Receives JavaScript actions and raises events carrying code, a URL and a line number.
Namespace Jsto.Wpf
	Public Interface IJstoController
		Sub HandleJavaScriptAction(action As JavaScriptAction)
		Event RaiseJavaScriptEvent(code As String, url As String, line As Integer)
	End Interface
End Namespace
