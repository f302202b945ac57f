' Base class for the footnote tab states. It defines the two states and the navigation delegate
' each state receives from its owner. Concrete states implement the Activate and Deactivate hooks
' that the owner calls around every state switch.
Option Explicit On
Option Strict On

Imports LorviLin.Common.Wpf

Namespace PowerPoint.TOCV3.UI.UserLevelEdition
    Public MustInherit Class FootnoteTabViewModelState
        Inherits NotifyPropertyChangedBase

        Public Enum State
            Normal
            Picking
        End Enum

        Public Delegate Sub NavigateToDelegate(state As State)

        Protected ReadOnly NavigateTo As NavigateToDelegate

        Public MustOverride Sub Activate()
        Public MustOverride Sub Deactivate()

        Protected Sub New(navigateTo As NavigateToDelegate)
            Me.NavigateTo = navigateTo
        End Sub

    End Class
End Namespace
