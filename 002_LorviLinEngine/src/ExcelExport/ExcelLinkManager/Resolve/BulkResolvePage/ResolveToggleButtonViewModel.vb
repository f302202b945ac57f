Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ExcelExport.ExcelLinkManager.Resolve.BulkResolvePage

    ''' <summary>
    ''' The resolve button with its drop-down: the button resolves the selected links from the chosen
    ''' source once, the drop-down's entry also assigns that source to them for good. Both are
    ''' enabled only while links and a source are selected.
    ''' </summary>
    Public Class ResolveToggleButtonViewModel
        Inherits NotifyPropertyChangedBase

        Private _isEnabled As Boolean
        Private _isDropDownOpen As Boolean

        Public Sub New(resolveAsync As Func(Of Task), resolveAndAssignSourceAsync As Func(Of Task))
            ResolveCommand = New ActionCommand(Async Sub(parameter) Await RunAsync(resolveAsync), True, "Excel Link Manager - Bulk Resolve")
            ResolveAndAssignSourceCommand = New ActionCommand(Async Sub(parameter) Await RunAsync(resolveAndAssignSourceAsync), True, "Excel Link Manager - Bulk Resolve And Assign Source")
        End Sub

        Public ReadOnly Property ResolveCommand As ICommand
        Public ReadOnly Property ResolveAndAssignSourceCommand As ICommand

        Public Property IsEnabled As Boolean
            Get
                Return _isEnabled
            End Get
            Set(value As Boolean)
                If _isEnabled = value Then Return
                _isEnabled = value
                If Not value Then IsDropDownOpen = False
                NotifyPropertyChanged(NameOf(IsEnabled))
            End Set
        End Property

        Public Property IsDropDownOpen As Boolean
            Get
                Return _isDropDownOpen
            End Get
            Set(value As Boolean)
                If _isDropDownOpen = value Then Return
                _isDropDownOpen = value
                NotifyPropertyChanged(NameOf(IsDropDownOpen))
            End Set
        End Property

        Private Async Function RunAsync(resolve As Func(Of Task)) As Task
            If Not IsEnabled Then Return
            IsDropDownOpen = False
            Await resolve.Invoke()
        End Function
    End Class
End Namespace
