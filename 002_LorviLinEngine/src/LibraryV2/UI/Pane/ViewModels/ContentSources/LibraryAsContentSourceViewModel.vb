' Content source for the slide and shape library, created already selected; entering or leaving
' its tab does nothing.
Imports LorviLin.Engine.Tools.UI

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
	Public Class LibraryAsContentSourceViewModel
		Inherits ContentSourceViewModelBase

#Region "Constructors"

		Public Const LibraryName As String = "Slides & Shapes"

		Public Sub New(paneHost As IPaneHost)
			MyBase.New(LibraryName, ContentSourceType.Library, True, paneHost)
		End Sub

#End Region

		Protected Overrides Sub OnLeavingTab()
		End Sub

		Protected Overrides Sub OnEnteringTab()
		End Sub
	End Class
End Namespace
