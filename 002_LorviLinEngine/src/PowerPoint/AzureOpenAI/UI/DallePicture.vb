' Wraps an image saved to a local file so the UI can show it with a tooltip of both prompts and
' insert it into the slide in the active PowerPoint window.
Imports System.IO
Imports Microsoft.Office.Core
Imports LorviLin.Common
Imports LorviLin.Common.Languages

Namespace PowerPoint.AzureOpenAI.UI
	Public Class DallePicture

		Private ReadOnly _localPath As String
		''' <summary>
		''' The file is read on first access only and then cached, so later changes to the file are
		''' not seen.
		''' </summary>
		Private ReadOnly _imageByteArrayLazy As New Lazy(Of Byte())(Function() File.ReadAllBytes(_localPath))

		Public ReadOnly Property ImageByteArray As Byte()
			Get
				Return _imageByteArrayLazy.Value
			End Get
		End Property

		Public Sub New(localPath As String, originalPrompt As String,
					   revisedPrompt As String)

			_localPath = localPath
			Tooltip = $"Original Prompt: {originalPrompt}" + Environment.NewLine + Environment.NewLine + $"Revised Prompt: {revisedPrompt}"

		End Sub

		Public ReadOnly Property Tooltip As String

		Public ReadOnly Property InsertInActiveSlideCommand As New Tools.LorviLinTheme.Commands.ActionCommand(Sub(o) InsertInActiveSlide(), True, "AI image insert in active slide")

		Public Sub InsertInActiveSlide()
			Dim documentWindow = CType(Engine.PowerPoint.Application.ActiveWindow, Microsoft.Office.Interop.PowerPoint.DocumentWindow)

			Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = CType(documentWindow.View.Slide,
				Microsoft.Office.Interop.PowerPoint.Slide)
			' The image fills a 512 by 512 rectangle at the slide's top-left corner. The aspect
			' ratio is locked after the fill, so resizing keeps it square.
			Dim out = slide.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 0, 0, 512, 512)
			out.Fill.UserPicture(_localPath)
			out.LockAspectRatio = MsoTriState.msoTrue
		End Sub

	End Class
End Namespace
