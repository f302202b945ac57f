' Shared base for onboarding in-app messages. Subclasses supply the title, the subtitle and the
' element to highlight, while the base owns the close flag and a close command. Views observe
' ShouldBeClosed through the change notification raised in its setter.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Onboarding.ViewModel
    Public MustInherit Class OnboardingViewModelBase
        Inherits NotifyPropertyChangedBase
        Implements Interfaces.IInAppMessageViewModel

        Private _shouldBeClosed As Boolean = False
        Public Property ShouldBeClosed As Boolean Implements Interfaces.IInAppMessageViewModel.ShouldBeClosed
            Get
                Return _shouldBeClosed
            End Get
            Set(value As Boolean)
                ' Notifies on every assignment, even when the value is unchanged, so setting True
                ' twice raises two notifications.
                _shouldBeClosed = value
                NotifyPropertiesChanged(NameOf(ShouldBeClosed))
            End Set
        End Property

        Public MustOverride ReadOnly Property Title As String Implements Interfaces.IInAppMessageViewModel.Title

        Public MustOverride ReadOnly Property SubTitle As String Implements Interfaces.IInAppMessageViewModel.SubTitle

        ''' <summary>
        ''' Only sets the flag, and unlike the subclasses' advance commands it dispatches no event.
        ''' </summary>
        Public ReadOnly Property CloseCommand As ICommand = New ActionCommand(Sub() ShouldBeClosed = True, True, "Onboarding - Close") Implements Interfaces.IInAppMessageViewModel.CloseCommand

        Public MustOverride Property ElementToHighlight As IHighlightableElement Implements Interfaces.IInAppMessageViewModel.ElementToHighlight
    End Class

End Namespace
