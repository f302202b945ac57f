' Disposable window contract whose one extra member brings it to the front.
Namespace Jsto.Wpf
	Public Interface IChromiumWindow
		Inherits IDisposable

		Sub BringToFront()
	End Interface
End Namespace
