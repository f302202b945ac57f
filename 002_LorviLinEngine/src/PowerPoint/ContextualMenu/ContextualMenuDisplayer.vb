' Opens a contextual menu for a PowerPoint selection when the injected factory allows one, and
' logs any failure while building or opening it as a warning.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ContextualMenu
Public Class ContextualMenuDisplayer
	Private ReadOnly _contextualMenuFactory As IContextualMenuFactory

	Public Sub New(contextualMenuFactory As IContextualMenuFactory)
		_contextualMenuFactory = contextualMenuFactory
	End Sub

	Private Sub TryShowContextualMenu(selection As MsPowerPoint.Selection)
		If Not _contextualMenuFactory.CanCreateContextualMenu(selection) Then
			Return
		End If

		' The permission check runs before Create because some factories depend on that order.
		Try
			Dim contextualMenu As IContextualMenu = _contextualMenuFactory.Create(selection)
			contextualMenu.Open()
			' Gives focus back to the PowerPoint window once the menu is open.
			selection.Application.TryGetActiveWindow().Activate()
		Catch ex As Exception
			Log.Warning("Cannot open context menu", ex)
		End Try
	End Sub
End Class
End Namespace
