' Builds and shows a small floating window of actions for one selected linked shape. Open creates
' the view model from the application, the manager command and the link breaker service. It then
' shows the window and records a stats action. The window is placed beside the shape each time it
' is activated, not before it is shown, because its rendered height is only known after layout.
Imports System.Windows
Imports LorviLin.Engine.Tools.Powerpoint
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Linq
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager
Imports LorviLin.Engine.ExcelExport.LorviLinLink.LinksBreaker
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking
Imports Application = Microsoft.Office.Interop.PowerPoint.Application
Imports Point = System.Windows.Point

Namespace PowerPoint.ContextualMenu.ExcelLinkManagementContextualMenu
    Public Class ExcelLinkActionsContextualMenu
        Implements IContextualMenu

        Private ReadOnly _selection As Selection
        Private ReadOnly _application As Application
        Private ReadOnly _openExcelLinkManagerCommand As OpenExcelLinkManagerCommand
        Private ReadOnly _linksBreakerService As ILinksBreakerService

        Public Sub New(selection As Selection,
                       application As Application,
                       openExcelLinkManagerCommand As OpenExcelLinkManagerCommand,
                       linksBreakerService As ILinksBreakerService)

            _selection = selection
            _application = application
            _openExcelLinkManagerCommand = openExcelLinkManagerCommand
            _linksBreakerService = linksBreakerService
        End Sub

        Public Sub Open() Implements IContextualMenu.Open
            Dim menuWindow As New ExcelLinkActionsContextualMenuWindow(
                New ExcelLinkActionsContextualMenuViewModel(_application, _openExcelLinkManagerCommand, _linksBreakerService))

            ' This runs on every activation, not just the first, and it re-reads the selection
            ' each time. Single throws unless exactly one shape is selected; the factory checks
            ' this only when the menu is created.
            AddHandler menuWindow.Activated, Sub() SetWindowPosition(menuWindow, _selection.SaferSelectedShapes.Single())

            menuWindow.Show()

            StatsTracker.TrackSingleAction(LorviLinActions.PPTOpenActionsOnXLLinkContextMenu)
        End Sub

        ''' <summary>
        ''' Converts the shape's top-right corner from slide points to WPF pixels, then moves the
        ''' window so its bottom-right corner sits on that point. For example, pixel point (800,
        ''' 200) with Width 150 and ActualHeight 40 gives Left 650 and Top 160.
        ''' </summary>
        Private Sub SetWindowPosition(window As ExcelLinkActionsContextualMenuWindow, shape As Shape)
            Dim activeWindow = _application.TryGetActiveWindow()

            Dim topRightShape = New Point(shape.Right(), shape.Top)

            Dim pixelPoint As Point = PointsToWPFPixelsConverter.Convert(topRightShape, activeWindow)
            window.Left = pixelPoint.X - window.Width
            window.Top = pixelPoint.Y - window.ActualHeight
        End Sub

    End Class
End Namespace
