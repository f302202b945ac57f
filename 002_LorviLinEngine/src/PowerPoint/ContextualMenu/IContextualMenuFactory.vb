' Two decorators over the contextual menu factory contract. The first refuses to create a menu
' while an Excel link contextual menu is visible; it learns this from display events and from that
' window's Disappeared event. The second picks the first of several factories that accepts the
' selection. Its CanCreateContextualMenu must be called before Create, because Create uses the
' factory stored by the last check.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Event

Namespace PowerPoint.ContextualMenu
Public Class CannotCreateIfExcelLinkContextualMenuIsVisible
	Implements IEventProcessor, IContextualMenuFactory

	Private ReadOnly _contextualMenuFactory As IContextualMenuFactory
	''' <summary>
	''' Set when an Excel link menu display event arrives, and cleared when that menu window
	''' disappears.
	''' </summary>
	Private _excelContextualMenuIsVisible As Boolean = False

	Public Sub New(contextualMenuFactory As IContextualMenuFactory)
		_contextualMenuFactory = contextualMenuFactory
	End Sub

	Public Function Create(selection As MsPowerPoint.Selection) As IContextualMenu Implements IContextualMenuFactory.Create
		Return _contextualMenuFactory.Create(selection)
	End Function

	Public Function CanCreateContextualMenu(selection As MsPowerPoint.Selection) As Boolean Implements IContextualMenuFactory.CanCreateContextualMenu
		' Short-circuits, so the inner factory is not asked while the Excel link menu is visible.
		Return Not _excelContextualMenuIsVisible AndAlso _contextualMenuFactory.CanCreateContextualMenu(selection)
	End Function

	''' <summary>Nothing to prepare: the processor is subscribed to the display events where it is registered.</summary>
	Public Sub Initialize() Implements IEventProcessor.Initialize
	End Sub

	Public Sub Process(e As IEvent) Implements IEventProcessor.Process
		' Compares the exact runtime type, so subclasses of this event are ignored.
		If e.GetType = GetType(Onboarding.Infra.Events.ExcelLinkContextualMenuDisplayed) Then
			Dim excelLinkEvent = DirectCast(e, Onboarding.Infra.Events.ExcelLinkContextualMenuDisplayed)
			Dim excelLinkContextualMenuWindow = DirectCast(excelLinkEvent.ExcelLinkContextualMenuWindow, ExcelLinkContextualMenu.IHighlightableElement)
			_excelContextualMenuIsVisible = True
			AddHandler excelLinkContextualMenuWindow.Disappeared, Sub()
																  _excelContextualMenuIsVisible = False
															  End Sub
		End If
	End Sub
End Class

Public Class ContextualMenuFactoryWithPriority
	Implements IContextualMenuFactory

	Private ReadOnly _factories As List(Of IContextualMenuFactory)
	Private _validFactory As IContextualMenuFactory

	Public Sub New(factories As List(Of IContextualMenuFactory))
		_factories = factories
	End Sub

	Public Function CanCreateContextualMenu(selection As MsPowerPoint.Selection) As Boolean Implements IContextualMenuFactory.CanCreateContextualMenu
		' List order sets the priority: if factories A and B both accept, A is stored. Nothing is
		' stored when none accept.
		_validFactory = _factories.FirstOrDefault(Function(factory) factory.CanCreateContextualMenu(selection))
		Return _validFactory IsNot Nothing
	End Function

	Public Function Create(selection As MsPowerPoint.Selection) As IContextualMenu Implements IContextualMenuFactory.Create
		' Returns Nothing if no earlier check has found a factory.
		Return _validFactory?.Create(selection)
	End Function
End Class
End Namespace
