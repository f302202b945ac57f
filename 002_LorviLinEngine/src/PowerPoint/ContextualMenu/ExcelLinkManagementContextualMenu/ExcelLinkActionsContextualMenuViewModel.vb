' Backs the linked-shape action menu with commands for update, go to source, link information,
' update all, the manager pane and breaking the link. The constructor subscribes to four
' PowerPoint application events. Any of them sets ShouldBeClosed, which unsubscribes all four and
' raises a change notification. Most commands close the dropdown and clear _closable while they
' run, so TryClose is ignored during them. Event-driven closing goes through CloseMenu and does
' not consult _closable.
Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager
Imports LorviLin.Engine.ExcelExport.LorviLinLink.LinksBreaker
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ContextualMenu.ExcelLinkManagementContextualMenu
    Partial Public Class ExcelLinkActionsContextualMenuViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _application As Application
        Private ReadOnly _openExcelLinkManagerCommand As OpenExcelLinkManagerCommand
        Private ReadOnly _linksBreakerService As ILinksBreakerService

        Public Sub New(application As Application,
                       openExcelLinkManagerCommand As OpenExcelLinkManagerCommand,
                       linksBreakerService As ILinksBreakerService)
            _application = application
            _openExcelLinkManagerCommand = openExcelLinkManagerCommand
            _linksBreakerService = linksBreakerService

            ' Subscribing here means the application holds delegates to this instance until
            ' ShouldBeClosed becomes True and RemoveHandlers runs.
            AddHandlers()
        End Sub

        Private _shouldBeClosed As Boolean = False
        ''' <summary>
        ''' Only a True value unsubscribes. Setting it back to False does not subscribe again, so a
        ''' closed view model no longer reacts to application events.
        ''' </summary>
        Public Property ShouldBeClosed As Boolean
            Get
                Return _shouldBeClosed
            End Get
            Set(value As Boolean)
                _shouldBeClosed = value
                If _shouldBeClosed Then
                    RemoveHandlers()
                End If
                NotifyPropertiesChanged(NameOf(ShouldBeClosed))
            End Set
        End Property

        Private _dropDownIsOpen As Boolean = False
        Public Property DropDownIsOpen As Boolean
            Get
                Return _dropDownIsOpen
            End Get
            Set(value As Boolean)
                _dropDownIsOpen = value
                ' HasAccessToExcelLinkManager is also announced, so bindings re-read the feature
                ' flag each time the dropdown opens or closes.
                NotifyPropertiesChanged(NameOf(DropDownIsOpen), NameOf(HasAccessToExcelLinkManager))
            End Set
        End Property

        Public Property ToggleDropDownIsOpenCommand As ICommand = New ActionCommand(Sub()
                                                                                        DropDownIsOpen = Not DropDownIsOpen
                                                                                    End Sub,
                                                                                    True, "Excel Link Management Contextual Menu - Toggle Visibility")

        ''' <summary>
        ''' While a non-closing command is running, _closable is False and a close request made here
        ''' is dropped rather than deferred.
        ''' </summary>
        Public Sub TryClose()
            If _closable Then
                ShouldBeClosed = True
            End If
        End Sub

        ''' <summary>
        ''' Wraps an action so that it first closes the dropdown, then runs with _closable set to
        ''' False, and restores _closable to True once the action returns.
        ''' </summary>
        Private Function GetNonClosingActionCommand(action As Action, featureName As String) As ICommand
            Return New ActionCommand(Sub()
                                         DropDownIsOpen = False
                                         _closable = False
                                         action()
                                         _closable = True
                                     End Sub, True, featureName)
        End Function

        ''' <summary>
        ''' Starts as True so that TryClose works until a wrapped command runs. The wrapped commands
        ''' read it when they execute, not when they are built.
        ''' </summary>
        Private _closable As Boolean = True

        ''' <summary>
        ''' Update, go to source, link information and update all each record a stats action and
        ''' then call an engine routine. The manager pane command only executes the injected
        ''' command.
        ''' </summary>
        Public Property UpdateCommand As ICommand = GetNonClosingActionCommand(AddressOf Update, "Excel Link Management Contextual Menu - Update")

        Private Sub Update()
            StatsTracker.TrackSingleAction(LorviLinActions.PPTUpdateXLLinkContextMenu)
            Engine.PowerPoint.TryToUpdateData()
        End Sub

        Public Property GoToSourceCommand As ICommand = GetNonClosingActionCommand(AddressOf GoToSource, "Excel Link Management Contextual Menu - Go to source")

        Private Sub GoToSource()
            StatsTracker.TrackSingleAction(LorviLinActions.PPTGoToSourceXLLinkContextMenu)
            Engine.PowerPoint.TryGoToSourceIfUnique()
        End Sub

        Public Property LinkInformationCommand As ICommand = GetNonClosingActionCommand(AddressOf OpenLinkInfoWindow, "Excel Link Management Contextual Menu - Open link info window")

        Private Sub OpenLinkInfoWindow()
            StatsTracker.TrackSingleAction(LorviLinActions.PPTLinkInfoXLLinkContextMenu)
            Engine.PowerPoint.TryOpenExcelLinkInformationWindow()
        End Sub

        Public Property UpdateAllCommand As ICommand = GetNonClosingActionCommand(AddressOf UpdateAll, "Excel Link Management Contextual Menu - Open Update all window")

        Private Sub UpdateAll()
            StatsTracker.TrackSingleAction(LorviLinActions.PPTUpdateAllXLLinkContextMenu)
            Engine.PowerPoint.TryLaunchContentUpdater()
        End Sub

        Public Property ExcelLinkManagerCommand As ICommand = GetNonClosingActionCommand(AddressOf OpenExcelLinkManagerPane, "Excel Link Management Contextual Menu - Open Excel Link Manager pane")

        Private Sub OpenExcelLinkManagerPane()
            _openExcelLinkManagerCommand.Execute()
        End Sub

        ''' <summary>
        ''' Unlike the other actions, this is a plain ActionCommand. It neither closes the dropdown
        ''' nor blocks TryClose while the links are broken.
        ''' </summary>
        Public ReadOnly Property BreakLinkCommand As ICommand = New ActionCommand(AddressOf BreakLink, True, "Excel Link Management Contextual Menu - Break Link")

        Private Sub BreakLink()
            _linksBreakerService.BreakSelectedLinks()
        End Sub

        ''' <summary>
        ''' Read from FeatureManager on every get; bindings refresh it through the DropDownIsOpen
        ''' notification.
        ''' </summary>
        Public ReadOnly Property HasAccessToExcelLinkManager As Boolean
            Get
                Return FeatureManager.UseExcelLinkManager
            End Get
        End Property

        ''' <summary>
        ''' The four handlers ignore their arguments and only match the event signatures. The cancel
        ''' argument is left unchanged, so the presentation still closes.
        ''' </summary>
        Private Sub CloseMenuOnSlideSelectionChanged(slideRange As SlideRange)
            CloseMenu()
        End Sub

        Private Sub CloseMenuOnWindowSelectionChanged(selection As Selection)
            CloseMenu()
        End Sub

        Private Sub CloseMenuOnPresentationBeforeClose(presentation As Presentation, ByRef cancel As Boolean)
            CloseMenu()
        End Sub

        Private Sub CloseMenuOnSlideShowBegin(slideShowWindow As SlideShowWindow)
            CloseMenu()
        End Sub

        Private Sub CloseMenu()
            ShouldBeClosed = True
        End Sub

        ''' <summary>
        ''' These must match RemoveHandlers exactly, with the same events and the same AddressOf
        ''' targets, or a closed menu would stay subscribed.
        ''' </summary>
        Private Sub AddHandlers()
            AddHandler _application.SlideSelectionChanged, AddressOf CloseMenuOnSlideSelectionChanged
            AddHandler _application.WindowSelectionChange, AddressOf CloseMenuOnWindowSelectionChanged
            AddHandler _application.PresentationBeforeClose, AddressOf CloseMenuOnPresentationBeforeClose
            AddHandler _application.SlideShowBegin, AddressOf CloseMenuOnSlideShowBegin
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler _application.SlideSelectionChanged, AddressOf CloseMenuOnSlideSelectionChanged
            RemoveHandler _application.WindowSelectionChange, AddressOf CloseMenuOnWindowSelectionChanged
            RemoveHandler _application.PresentationBeforeClose, AddressOf CloseMenuOnPresentationBeforeClose
            RemoveHandler _application.SlideShowBegin, AddressOf CloseMenuOnSlideShowBegin
        End Sub

    End Class
End Namespace
