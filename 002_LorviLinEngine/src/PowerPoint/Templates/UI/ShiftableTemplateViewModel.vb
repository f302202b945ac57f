' Wraps an existing template view model and adds up and down shift commands plus first and last
' flags, for ordering templates in a list. Every template property is read through to the inner
' view model on each access, so changes there show through. The shift commands move nothing
' themselves. Each one calls the supplied action with this template's Id and a direction, leaving
' the reordering to whoever built the wrapper. That same builder also decides IsFirst and IsLast.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerpointToolbox.Templates.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Templates.UI
Friend Class ShiftableTemplateViewModel
    Implements ITemplateViewModel
    Implements IShiftableTemplateViewModel

    Private ReadOnly _innerTemplateViewModel As ITemplateViewModel,
                     _shiftAction As Action(Of String, ShiftDirection)

    ''' <summary>
    ''' isFirst and isLast are set only here and are read-only afterwards, so after a shift the
    ''' wrappers have to be rebuilt for the flags to reflect the new order.
    ''' </summary>
    Public Sub New(innerTemplateViewModel As ITemplateViewModel, shiftAction As Action(Of String, ShiftDirection), isFirst As Boolean, isLast As Boolean)
        _innerTemplateViewModel = innerTemplateViewModel
        _shiftAction = shiftAction
        Me.IsFirst = isFirst
        Me.IsLast = isLast
    End Sub

    ''' <summary>
    ''' The lambda reads Id when the command executes, not when it is built, so it passes the inner
    ''' view model's Id at the moment of the click.
    ''' </summary>
    Public ReadOnly Property ShiftUpCommand As ICommand =
            New ActionCommand(Sub() _shiftAction.Invoke(Id, ShiftDirection.Up), True, "Move template up") Implements IShiftableTemplateViewModel.ShiftUpCommand

    Public ReadOnly Property ShiftDownCommand As ICommand =
            New ActionCommand(Sub() _shiftAction.Invoke(Id, ShiftDirection.Down), True, "Move template up") Implements IShiftableTemplateViewModel.ShiftDownCommand

    Public ReadOnly Property IsFirst As Boolean Implements IShiftableTemplateViewModel.IsFirst
    Public ReadOnly Property IsLast As Boolean Implements IShiftableTemplateViewModel.IsLast

    ''' <summary>
    ''' This member and those below forward straight to the inner view model without storing any
    ''' value.
    ''' </summary>
    Public ReadOnly Property Name As String Implements ITemplateViewModel.Name
        Get
            Return _innerTemplateViewModel.Name
        End Get
    End Property

    Public ReadOnly Property Description As String Implements ITemplateViewModel.Description
        Get
            Return _innerTemplateViewModel.Description
        End Get
    End Property

    Public ReadOnly Property LastEditionDate As String Implements ITemplateViewModel.LastEditionDate
        Get
            Return _innerTemplateViewModel.LastEditionDate
        End Get
    End Property

    Public ReadOnly Property IsDefault As Boolean Implements ITemplateViewModel.IsDefault
        Get
            Return _innerTemplateViewModel.IsDefault
        End Get
    End Property

    Public ReadOnly Property Id As String Implements ITemplateViewModel.Id
        Get
            Return _innerTemplateViewModel.Id
        End Get
    End Property

    Public ReadOnly Property IsDynamic As Boolean Implements ITemplateViewModel.IsDynamic
        Get
            Return _innerTemplateViewModel.IsDynamic
        End Get
    End Property

    Public ReadOnly Property IsNewOrModified As Boolean Implements ITemplateViewModel.IsNewOrModified
        Get
            Return _innerTemplateViewModel.IsNewOrModified
        End Get
    End Property

    Public ReadOnly Property TemplateMenuViewModel As TemplateMenuViewModel Implements ITemplateViewModel.TemplateMenuViewModel
        Get
            Return _innerTemplateViewModel.TemplateMenuViewModel
        End Get
    End Property
End Class
End Namespace
