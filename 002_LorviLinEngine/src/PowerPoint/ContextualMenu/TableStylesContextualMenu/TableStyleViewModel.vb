' View model for one table style entry in the popup. It exposes the style's name and thumbnail,
' plus a command that runs the owner's callback, applies the style and refocuses the active
' PowerPoint window.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.ContextualMenu.TableStylesContextualMenu


Public Class TableStyleViewModel

	Public Const TableStylesButton As String = nameof(TableStylesButton)

	Private ReadOnly _tableStyle As TableStyle
	Private ReadOnly _onApplyCallBack As Action

	Public ReadOnly Property Name As String
		Get
			Return _tableStyle.Name
		End Get
	End Property

	Public ReadOnly Property Thumbnail As Byte()
		Get
			Return _tableStyle.Thumbnail
		End Get
	End Property

	Public ReadOnly Property ThumbnailHeight As Integer
		Get
			' Integer division of the 144-point width gives 72, so thumbnails are twice as wide as
			' they are high.
			Return ThumbnailWitdthPt \ 2
		End Get
	End Property

	Public ReadOnly Property ThumbnailWitdh As Integer
		Get
			Return ThumbnailWitdthPt
		End Get
	End Property

	Private Const ThumbnailWitdthPt As Integer = 144

	Public Sub New(style As TableStyle, onApplyCallBack As Action)
		_tableStyle = style
		_onApplyCallBack = onApplyCallBack
	End Sub

	Public Property ApplyCommand As ICommand = New ActionCommand(AddressOf Apply, True, "Apply selected table style from popup")

	Private Sub Apply()
		' The callback runs before the style is applied, and refocusing the window comes last.
		_onApplyCallBack.Invoke()
		Engine.PowerPoint.TryApplyTableStyle(_tableStyle, False)
		Engine.PowerPoint.Application.ActiveWindow.Activate()
	End Sub
End Class

End Namespace
