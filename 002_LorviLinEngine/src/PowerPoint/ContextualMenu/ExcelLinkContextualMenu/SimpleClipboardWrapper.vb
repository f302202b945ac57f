Imports System.Windows.Forms


Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu

	''' <summary>
	''' Checks only for text formats on the Windows Forms clipboard. Data in any other format gives
	''' False.
	''' </summary>
	Public Class SimpleClipboardWrapper
		Implements IClipboardWrapper

		''' <summary>
		''' Tells if something can be pasted in the clipboard in any text form.
		''' </summary>
		''' <returns>True if data can be pasted as text.</returns>
		Public Function ClipboardCanBePastedAsText() As Boolean Implements IClipboardWrapper.ClipboardCanBePastedAsText
			Return Clipboard.ContainsText()
		End Function
	End Class

End Namespace
