Imports Microsoft.Office.Interop
Imports XlPictureAppearance = Microsoft.Office.Interop.Excel.XlPictureAppearance
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Interfaces
Imports Application = Microsoft.Office.Interop.PowerPoint.Application

Namespace CrossAppMarshaling.LorviLinAddinFinder

	''' <summary>
	''' Offers methods called to communicate with LorviLin PowerPoint Addin
	''' </summary>
	''' <remarks>Needed for cross presentation tasks such as linked tables and charts</remarks>
	Public Class PowerPointAddinWrapper
		Inherits AddinWrapper(Of PptMethods)
		Implements IPptMethods

		''' <summary>
		''' Wraps a PowerPoint Addin
		''' </summary>
		''' <param name="addin">the Addin object, of which the exposed methods will be called from other applications</param>
		Public Sub New(addin As Object)
			' The addin object may be Nothing when the add-in could not be connected. It is passed
			' to the base class as is.
			MyBase.New(addin)
		End Sub

		#Region "PptMethods implementation - cannot be included in the base generic class because of constraint of IPptMethods on PptMethods"

		''' <summary>
		''' Inserts an object considered as an Excel source object in a slide and resize it
		''' </summary>
		''' <param name="source">Object need to be added on the destination slide.</param>
		''' <param name="destSlide">The slide in which the object is pasted.</param>
		''' <param name="destShapeSnapshot">Excel resize snapshot</param>
		''' <param name="pictureAppearance">Appearance of the object need to be added in the destination slide.</param>
		Public Sub ExposedPasteImageInPptAndResize(source As Object, destSlide As Slide, destShapeSnapshot As Object, desiredWidth As Single, pictureAppearance As XlPictureAppearance) Implements IPptMethods.ExposedPasteImageInPptAndResize
			' DesiredWidth is forwarded alongside the snapshot. The resize itself runs inside the
			' PowerPoint add-in.
			ExposedMethods.ExposedPasteImageInPptAndResize(source, destSlide, destShapeSnapshot, desiredWidth, pictureAppearance)
		End Sub

		''' <summary>
		''' Inserts an table considered as an Excel source object in a slide.
		'''	The pre-requisite is that the object is a ContentRange.
		''' </summary>
		''' <param name="source">Object need to be added on the destination slide.</param>
		''' <param name="destinationSelection">The selection used for this export: if single cell selected, replaces its content.</param>
		Public Sub ExposedPasteTableInPpt(source As Object, destinationSelection As Selection) Implements IPptMethods.ExposedPasteTableInPpt
			' The source must be a ContentRange. With a single selected cell, the add-in replaces
			' that cell's content.
			ExposedMethods.ExposedPasteTableInPpt(source, destinationSelection)
		End Sub

		''' <summary>
		''' Creates a new hyperlink on a text range in the destination Shape.
		''' </summary>
		''' <param name="destTextRange">The destination TextRange for the hyperlink.</param>
		''' <param name="destActiveSlide">The slide in which the object is.</param>
		''' <param name="text">Text displayed with the hyperlink.</param>
		''' <param name="source">Object considered as the Hyperlink target.</param>
		''' <param name="pictureAppearance">Appearance of the object need to be linked in the destination slide.</param>
		Public Function ExposedInsertHyperlinkInPpt(destTextRange As TextRange, destActiveSlide As Slide, text As String,
												source As object, pictureAppearance As XlPictureAppearance) As Hyperlink Implements IPptMethods.ExposedInsertHyperlinkInPpt
			' CType lets a Nothing result through as Nothing. Any other object that is not a
			' Hyperlink throws.
			Return CType(ExposedMethods.ExposedInsertHyperlinkInPpt(destTextRange, destActiveSlide, text, source, pictureAppearance), Hyperlink)
		End Function

		''' <summary>
		''' This returns the add-in's selected shape on the given slide. Callers must handle
		''' Nothing.
		''' </summary>
		Public Function ExposedGetSelectedShape(sli As Slide) As Shape Implements IPptMethods.ExposedGetSelectedShape
			' A Nothing result from the add-in comes back as Nothing instead of throwing.
			Return CType(ExposedMethods.ExposedGetSelectedShape(sli), Shape)
		End Function

		''' <summary>
		''' Select the objects of the current slide based on the RangeInfo
		''' The method is called in an external application and executed in the context of the PPT application
		'''	to be available via RemoteAddIn Interface
		''' </summary>
		'''	<param name="destination">a Shape or a Range</param>
		Public Function GoToLastExport(destination As Object, uid As String, application As Application) As Boolean Implements IPptMethods.GoToLastExport
			' DirectCast throws if the add-in returns a boxed value that is not a Boolean.
			Return DirectCast(ExposedMethods.GoToLastExport(destination, uid, application), Boolean)
		End Function

		''' <summary>
		''' Displays a windows 10 toaster alert
		''' </summary>
		Public Sub DisplayToaster(text As String) Implements IPptMethods.DisplayToaster
			ExposedMethods.DisplayToaster(text)
		End Sub

		''' <summary>
		'''	 Updates the shortcuts contained in the selected slides, using the PowerPoint shape API instead of ranges logic.
		''' </summary>
		Public Sub UpdateLinksInSelection() Implements IPptMethods.UpdateLinksInSelection
			' This always throws. Updating links is not offered through this wrapper.
			Throw New NotSupportedException()
		End Sub

		#End Region
	End Class

End Namespace
