' Event that carries the Excel link contextual menu window, so onboarding can highlight it.
Imports LorviLin.Common.Event
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu

Namespace Onboarding.Infra.Events
Public Class ExcelLinkContextualMenuDisplayed
        Implements IEvent

        ''' <summary>
        ''' Exposed only as IHighlightableElement, so consumers see just the highlighting surface
        ''' and not the concrete window.
        ''' </summary>
        Public ReadOnly Property ExcelLinkContextualMenuWindow As IHighlightableElement

        Public Sub New(excelLinkContextualMenuWindow As ExcelLinkContextualMenuWindow)
            Me.ExcelLinkContextualMenuWindow = excelLinkContextualMenuWindow
        End Sub
    End Class
End Namespace
