#If Not MAC_OFFICE
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Engine.Interfaces
Imports Application = Microsoft.Office.Interop.Word.Application

Namespace CrossAppMarshaling.LorviLinAddinFinder

	''' <summary>
	''' Offers methods called to communicate with LorviLin Word Addin
	''' </summary>
	''' <remarks>Needed for cross presentation tasks, for instance updates when "Save As" command is changing document ID</remarks>
	Partial Public Class WordAddinWrapper
		Inherits AddinWrapper(Of WordMethods)
		Implements IWordMethods

		''' <summary>
		''' Wraps a Word Addin
		''' </summary>
		''' <param name="addin">the Addin object, of which the exposed methods will be called from other applications</param>
		Public Sub New(addin As Object)
			' This part is compiled only when MAC_OFFICE is not defined; WordAddinWrapper.2.vb
			' holds the IWordMethods members.
			MyBase.New(addin)
		End Sub

		#Region "WordMethods implementation - cannot be included in the base generic class because of constraint of IWordMethods on ExcelMethods"


		#End Region
	End Class

End Namespace
#End If
