' Opens the table style popup for one selected table. Open builds the view model and window with a
' fresh mouse hook, shows the window, positions it over the table's top-right corner and records a
' stats action. On the first opening ever, as stored in the system state, it also sets the view
' model to Visible and records that the popup has been seen, so later openings start with Visible
' False.
Imports System.Linq
Imports System.Windows
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.MouseAndKeyboard.MouseHooks
Imports LorviLin.Engine.Tools.Powerpoint
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Stats.Tracking
Imports Application = Microsoft.Office.Interop.PowerPoint.Application
Imports Point = System.Windows.Point

Namespace PowerPoint.ContextualMenu.TableStylesContextualMenu
    Public Class TableStylesContextualMenu
        Implements IContextualMenu

        Private ReadOnly _tableStyleRepository As ITableStyleRepository

        Private ReadOnly _systemState As ISystemState

        Private ReadOnly _selection As Selection

        Private ReadOnly _application As Application

        Public Sub New(tableStyleRepository As ITableStyleRepository, systemState As ISystemState, selection As Selection, application As Application)
            _tableStyleRepository = tableStyleRepository
            _systemState = systemState
            _selection = selection
            _application = application
        End Sub

        Public Sub Open() Implements IContextualMenu.Open
            Dim viewModel As New TableStylesContextualMenuViewModel(_tableStyleRepository, _application)
            Dim menuWindow As New TableStylesContextualMenuWindow(viewModel, New MouseHook)
            menuWindow.Show()
            ' Positioning happens after Show, so the actual size read in SetWindowPosition comes
            ' from a window that has been shown. Single relies on the factory having confirmed
            ' exactly one shape.
            SetWindowPosition(menuWindow, _selection.SaferShapes.Single())
            StatsTracker.TrackSingleAction(LorviLinActions.PPTOpenTableStylesPopup)
            ' The flag is written straight after the first display, so only that opening starts
            ' visible.
            If Not _systemState.UserHasAlreadySeenTableStylesContextMenu Then
                viewModel.Visible = True
                _systemState.UserHasAlreadySeenTableStylesContextMenu = True
            End If
        End Sub

        ''' <summary>
        ''' The window's bottom-right corner is placed 7 pixels above the shape's top-right corner.
        ''' For example, pixel point (800, 200) with ActualWidth 220 and ActualHeight 60 gives Left
        ''' 580 and Top 133.
        ''' </summary>
        Private Sub SetWindowPosition(menuWindow As TableStylesContextualMenuWindow, shape As Shape)
            Dim activeWindow = _application.TryGetActiveWindow()

            Dim topRightShape = New Point(shape.Right(), shape.Top)

            Dim pixelPoint As Point = PointsToWPFPixelsConverter.Convert(topRightShape, activeWindow)
            menuWindow.Left = pixelPoint.X - menuWindow.ActualWidth
            menuWindow.Top = pixelPoint.Y - menuWindow.ActualHeight - 7
        End Sub
    End Class
End Namespace
