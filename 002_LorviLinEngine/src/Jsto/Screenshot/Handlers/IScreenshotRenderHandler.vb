' Exposes the current rendered bitmap and lets the render surface be resized.
Imports System.Drawing

Namespace Jsto.Screenshot.Handlers
	Public Interface IScreenshotRenderHandler
		ReadOnly Property CurrentRendering As Bitmap
		Sub Resize(size As Size)
	End Interface
End Namespace
