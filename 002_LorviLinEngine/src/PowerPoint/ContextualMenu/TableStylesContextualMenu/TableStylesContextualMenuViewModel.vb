' Backs the table style popup. It exposes one item view model per stored style, a Visible flag
' with a toggle command, and ShouldBeClosed. The constructor subscribes to window selection
' changes, which close the menu, and to repository updates, which refresh the list. An update
' closes the menu if no styles remain. Closing removes both subscriptions. Each style item
' receives TrackStats, which records every use and records "opened and used" once per instance.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ContextualMenu.TableStylesContextualMenu
    Partial Public Class TableStylesContextualMenuViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _tableStyleRepository As ITableStyleRepository

        Private ReadOnly _application As Application

        Private _shouldBeClosed As Boolean = False
        ''' <summary>
        ''' Set on the first applied style, so the "opened and used" stat fires at most once per
        ''' menu instance.
        ''' </summary>
        Private _isUsed As Boolean

        ''' <summary>
        ''' Only a True value removes the handlers; False does not add them back.
        ''' </summary>
        Public Property ShouldBeClosed As Boolean
            Get
                Return _shouldBeClosed
            End Get
            Set(value As Boolean)
                _shouldBeClosed = value
                If value Then
                    RemoveHandlers()
                End If
                NotifyPropertiesChanged(NameOf(ShouldBeClosed))
            End Set
        End Property

        ''' <summary>
        ''' Builds new item view models from the repository on every read. Bindings re-read this
        ''' after UpdateViewModels raises its notification.
        ''' </summary>
        Public ReadOnly Property TableStyleViewModels As IEnumerable(Of TableStyleViewModel)
            Get
                Return _tableStyleRepository.GetStyles().Select(Function(t) New TableStyleViewModel(t, AddressOf TrackStats))
            End Get
        End Property

        Private _visible As Boolean
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                NotifyPropertiesChanged(NameOf(Visible))
            End Set
        End Property

        Public Property ToggleVisibility As ICommand = New ActionCommand(Sub() Visible = Not Visible, True, "Toggle Visibility of TableStyles Contextual Menu")

        Public Sub New(tableStyleRepository As ITableStyleRepository, application As Application)
            _tableStyleRepository = tableStyleRepository
            _application = application
            AddHandlers()
        End Sub

        Private Sub CloseMenuOnSelectionChanged(selection As Selection)
            ShouldBeClosed = True
        End Sub

        ''' <summary>
        ''' Applying three styles from one menu records the apply action three times and the
        ''' opened-and-used action once.
        ''' </summary>
        Private Sub TrackStats()
            StatsTracker.TrackSingleAction(LorviLinActions.PPTApplyTableStylesPopup)
            If Not _isUsed Then
                StatsTracker.TrackSingleAction(LorviLinActions.PPTTableStylesPopupOpenedAndUsed)
                _isUsed = True
            End If
        End Sub

        ''' <summary>
        ''' The change notification is raised even after closing, so the list still matches the
        ''' emptied repository.
        ''' </summary>
        Private Sub UpdateViewModels()
            If Not _tableStyleRepository.GetStyles().Any() Then
                ShouldBeClosed = True
            End If
            NotifyPropertiesChanged(NameOf(TableStyleViewModels))
        End Sub
        ''' <summary>The menu closes on a change of selection and follows the styles of the repository.</summary>
        Private Sub AddHandlers()
            AddHandler _application.WindowSelectionChange, AddressOf CloseMenuOnSelectionChanged
            AddHandler _tableStyleRepository.Updated, AddressOf UpdateViewModels
        End Sub

        ''' <summary>
        ''' This must mirror AddHandlers with the same events and AddressOf targets.
        ''' </summary>
        Private Sub RemoveHandlers()
            RemoveHandler _application.WindowSelectionChange, AddressOf CloseMenuOnSelectionChanged
            RemoveHandler _tableStyleRepository.Updated, AddressOf UpdateViewModels
        End Sub

    End Class
End Namespace
