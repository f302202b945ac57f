' Describes an in-app message with a title and subtitle, an element it may highlight, a close
' command, and a flag that marks it for closing.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu

Namespace Onboarding.ViewModel.Interfaces
    Public Interface IInAppMessageViewModel
        Property ElementToHighlight As IHighlightableElement
        Property ShouldBeClosed As Boolean
        ReadOnly Property CloseCommand As ICommand
        ReadOnly Property Title As String
        ReadOnly Property SubTitle As String
    End Interface
End Namespace
