' Shows the Excel link menu window beside the one shape selected after a paste, and places it
' according to what the user is editing. Open shows the window first, then positions it, then
' dispatches ExcelLinkContextualMenuDisplayed with the window and records a stats action.
' Positioning covers three cases: text cursor in a table cell, text cursor in other text, or a
' pasted shape. Each case builds an anchor in PowerPoint points and converts it with
' PointsToWPFPixelsConverter against the active document window. The window's content size is then
' subtracted so the menu sits above the anchor.
Imports System.Windows
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Onboarding.Infra.Events
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Preview
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Public Class ExcelLinkContextualMenu
    Implements IContextualMenu

    Private ReadOnly _application As MsPowerPoint.Application
    Private ReadOnly _selection As MsPowerPoint.Selection
    Private ReadOnly _excelLinkContextualMenuWindow As ExcelLinkContextualMenuWindow
    Private ReadOnly _eventDispatcher As IEventDispatcher

    Public Sub New(application As MsPowerPoint.Application,
                   selection As MsPowerPoint.Selection,
                   excelLinkContextualMenuWindow As ExcelLinkContextualMenuWindow,
                   eventDispatcher As IEventDispatcher)
        _application = application
        _selection = selection
        _excelLinkContextualMenuWindow = excelLinkContextualMenuWindow
        _eventDispatcher = eventDispatcher
    End Sub

    Public Sub Open() Implements IContextualMenu.Open
        _excelLinkContextualMenuWindow.Show()
        ' Show must run before positioning because the offsets use the content's ActualWidth and
        ' ActualHeight, which WPF only measures once the window has been laid out. Single() throws
        ' unless exactly one shape is selected, which the factory's CanCreateContextualMenu checks
        ' beforehand.
        SetWindowPosition(_excelLinkContextualMenuWindow, _selection.SaferShapes().Single())

        _eventDispatcher.Dispatch(New ExcelLinkContextualMenuDisplayed(_excelLinkContextualMenuWindow))

        StatsTracker.TrackSingleAction(LorviLinActions.PPTOpenXLLinkContextMenu)
    End Sub

    Private Sub SetWindowPosition(menuWindow As ExcelLinkContextualMenuWindow,
                                  shape As MsPowerPoint.Shape)
        Dim coordinates As Point = GetCoordinatesToSetPosition(menuWindow, shape)

        menuWindow.Left = coordinates.X
        menuWindow.Top = coordinates.Y
    End Sub

    Private Function GetCoordinatesToSetPosition(menuWindow As ExcelLinkContextualMenuWindow,
                                                 shape As MsPowerPoint.Shape) As Point
        Dim validator = New SelectionValidator(_selection)
        Dim element As FrameworkElement = CType(menuWindow.Content, FrameworkElement)
        Dim activeWindow As MsPowerPoint.DocumentWindow = _application.TryGetActiveWindow()
        Dim isCursorInTextBox As Boolean = validator.IsCursorInTextBox()

        ' The table test comes first because a table with a text cursor would also satisfy the
        ' plain text case.
        If isCursorInTextBox AndAlso shape.IsTable() Then
            Return GetPointWhenWhenEditingTableCell(element, shape, activeWindow)
        ElseIf isCursorInTextBox Then
            ' The selection end index anchors the menu at the last selected character.
            Dim selectionEndIndex = SelectionHelper.GetSelectionEndIndex(_selection)
            Return GetPointWhenEditingTextRange(element, shape, selectionEndIndex,
                                                activeWindow)
        End If

        Return GetPointWhenPastingShape(element, shape, activeWindow)
    End Function

    Private Shared Function GetPointWhenWhenEditingTableCell(element As FrameworkElement,
                                                             shape As MsPowerPoint.Shape,
                                                             activeWindow As MsPowerPoint.DocumentWindow) _
        As Point
        ' The table shape is replaced by the selected cell's shape, so the coordinates below come
        ' from that cell rather than from the whole table.
        Dim cellIndex = shape.Table.SlowGetSelectedCellIndex()
        shape = cellIndex.GetCellShapeIn(shape.Table)
        Dim baseLeft As Single = shape.Left + shape.TextFrame.TextRange.BoundLeft
        ' The content height and a gap of 7 are subtracted here in PowerPoint points, before
        ' conversion, whereas GetPointWhenPastingShape subtracts them in WPF pixels, after
        ' conversion.
        Dim baseTop As Double = shape.Bottom() + shape.TextFrame.TextRange.BoundTop - element.ActualHeight - 7
        Dim pointOriginPowerpoint = New Point(baseLeft, baseTop)
        Return PointsToWPFPixelsConverter.Convert(pointOriginPowerpoint, activeWindow)
    End Function

    Private Shared Function GetPointWhenEditingTextRange(element As FrameworkElement,
                                                         shape As MsPowerPoint.Shape,
                                                         indexTextRange As Integer,
                                                         activeWindow As MsPowerPoint.DocumentWindow) As Point
        Dim textRange As MsPowerPoint.TextRange = shape.TextFrame.TextRange
        ' Takes the single character just before the end index, so an end index of 5 reads
        ' character 4.
        Dim textRangeCharacter As MsPowerPoint.TextRange = textRange.Characters(indexTextRange - 1, 1)

        ' The anchor is that character's right edge, raised by the content height, so the menu
        ' sits above and to the right of the caret.
        Dim pointOriginPowerpoint = New Point(textRangeCharacter.BoundLeft + textRangeCharacter.BoundWidth,
                                              textRangeCharacter.BoundTop - element.ActualHeight)

        Return PointsToWPFPixelsConverter.Convert(pointOriginPowerpoint, activeWindow)
    End Function

    Private Shared Function GetPointWhenPastingShape(element As FrameworkElement,
                                                     shape As MsPowerPoint.Shape,
                                                     activeWindow As MsPowerPoint.DocumentWindow) As Point
        ' The menu's bottom-right corner is aligned with the shape's top-right corner. For
        ' example, a corner converted to (800, 300) with content 200 by 40 gives (600, 253).
        Dim pointOriginPowerpoint = New Point(shape.Right(), shape.Top)
        Dim pointOriginWpfPixels As Point = PointsToWPFPixelsConverter.Convert(pointOriginPowerpoint, activeWindow)
        pointOriginWpfPixels.X += -element.ActualWidth
        pointOriginWpfPixels.Y += -element.ActualHeight - 7

        Return pointOriginWpfPixels
    End Function
End Class
End Namespace
