' Holds a TextRange and a TextRange2 and checks each one on every read by fetching its Start on
' the main thread. A failure surfaces as LorvilinInvalidComObjectException.
Imports System
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools

Namespace PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
	Friend Class PotentiallyInvalidTextRangeWrapper
		Inherits OfficeDispatcher

		Private _textRange As TextRange
		Private _textRange2 As TextRange2

		Protected ReadOnly Property TextRange As TextRange
			Get
				EnsureComObjectIsStillValid(Sub()
												Dim start As Int32 = _textRange.Start
											End Sub)
				Return _textRange
			End Get
		End Property

		Protected ReadOnly Property TextRange2 As TextRange2
			Get
				EnsureComObjectIsStillValid(Sub()
												Dim start As Int32 = _textRange2.Start
											End Sub)
				Return _textRange2
			End Get
		End Property

		Protected Sub New(textRange As TextRange, textRange2 As TextRange2)
			_textRange = textRange
			_textRange2 = textRange2
		End Sub

		''' <summary>
		''' Both ranges go to ToolsPpt.NaR, but the fields are not cleared, so later reads still
		''' probe the same references.
		''' </summary>
		Protected Sub Release()
			ToolsPpt.NaR(_textRange)
			ToolsPpt.NaR(_textRange2)
		End Sub
	End Class
End Namespace
