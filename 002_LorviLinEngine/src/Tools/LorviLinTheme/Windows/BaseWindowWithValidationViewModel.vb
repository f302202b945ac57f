' Base view model for dialog windows whose input must pass validation before they can be
' confirmed. The confirm command runs ValidateAllFields and then checks HasErrors. Only when there
' are no errors does it clear the canceled flag, run ActionButtonCallback and close the window it
' was given. The cancel command only closes the window. Subclasses call HookOnErrorsChangedEvent
' for each validated input, so that a change in any input's errors raises a HasErrors change
' notification for bindings.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls.Validation

Namespace Tools.LorviLinTheme.Windows

    Public MustInherit Class BaseWindowWithValidationViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Starts True, so closing through cancel or the window frame reports Canceled. It becomes
        ''' False only after a confirm with no errors.
        ''' </summary>
        Private _canceled As Boolean = True

        Public MustOverride ReadOnly Property HasErrors As Boolean


        Protected Sub HookOnErrorsChangedEvent(validator As IWithValidation)
            AddHandler validator.ErrorsChanged, AddressOf HandleErrorsChanged
        End Sub

        Private Sub HandleErrorsChanged()
            MyBase.NotifyPropertyChanged("HasErrors")
        End Sub

        ''' <summary>
        ''' The command parameter is expected to be the window to close.
        ''' </summary>
        Public Property ActionButtonCommand As ICommand = New ActionCommand(Sub(o As Object) ActionButton(o), True, "Confirm Input")
        Public Property ButtonCancelClickCommand As ICommand = New ActionCommand(AddressOf ButtonCancelClick, True, "Cancel Input")

        Private Shared Sub ButtonCancelClick(window As Window)
            CloseWindow(window)
        End Sub

        Private Sub ActionButton(window As Window)
            ' Validation must run before HasErrors is read, or fields that were never edited would
            ' not report errors yet.
            ValidateAllFields()
            If HasErrors Then
                Return
            End If

            _canceled = False
            ActionButtonCallback()
            CloseWindow(window)
        End Sub

        Protected Overridable Sub ActionButtonCallback()
        End Sub

        Private Shared Sub CloseWindow(window As Window)
            window.Close()
        End Sub
        Protected MustOverride Sub ValidateAllFields()

        Public ReadOnly Property Canceled As Boolean
            Get
                Return _canceled
            End Get
        End Property
    End Class

End Namespace
