' Wraps another contextual menu factory so a menu is offered only on the first check after a user
' paste. OnBeforePaste records that a paste started, whether shapes were selected and when.
' CanCreateContextualMenu consumes that record, rejects late checks for text pasted into shapes,
' and otherwise defers to the wrapped factory.
Imports LorviLin.Common.DateTimeProvider
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.UserEvents

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Public Class OnlyDirectlyAfterAPaste
    Implements IContextualMenuFactory

    Private ReadOnly _contextualMenuFactory As IContextualMenuFactory
    Private WithEvents _userPasteEventBearer As IUserPasteEventBearer
    Private ReadOnly _dateTimeProvider As IDateTimeProvider
    Private ReadOnly _clipboard As IClipboardWrapper
    Private _pasted As Boolean = False
    Private _lastPaste As DateTime
    Private _pastingIntoShape As Boolean
    ''' <summary>
    ''' Milliseconds allowed between the paste start and the check; the comparison is strict, so
    ''' exactly 300 still passes.
    ''' </summary>
    Private Const PasteEventTimeout As Integer = 300

    Public Sub New(contextualMenuFactory As IContextualMenuFactory,
                   userPasteEventBearer As IUserPasteEventBearer,
                   dateTimeProvider As IDateTimeProvider,
                   clipboard As IClipboardWrapper)
        _contextualMenuFactory = contextualMenuFactory
        _userPasteEventBearer = userPasteEventBearer
        _dateTimeProvider = dateTimeProvider
        _clipboard = clipboard
    End Sub

    Private Sub OnBeforePaste(selection As Microsoft.Office.Interop.PowerPoint.Selection) Handles _userPasteEventBearer.BeforePasteEvent
        _pasted = True
        _pastingIntoShape = selection.Type = Microsoft.Office.Interop.PowerPoint.PpSelectionType.ppSelectionShapes
        _lastPaste = _dateTimeProvider.Now()
    End Sub

    Public Function CanCreateContextualMenu(selection As Microsoft.Office.Interop.PowerPoint.Selection) As Boolean Implements IContextualMenuFactory.CanCreateContextualMenu
        If Not _pasted Then
            Return False
        End If
        ' The flag is cleared before the time check, so a rejected check still consumes the paste
        ' and later checks return False until the next paste.
        _pasted = False

        If ShouldBeIgnored() Then
            Return False
        End If

        Return _contextualMenuFactory.CanCreateContextualMenu(selection)
    End Function

    Private Function ShouldBeIgnored() As Boolean
        ' Only shape selections with text-pastable clipboard data are time-limited, and every
        ' other paste is never ignored. Example: a paste into a shape at t, checked at t+450 ms,
        ' gives 450 > 300, so it is ignored and logged as 450ms.
        If Not _pastingIntoShape OrElse Not _clipboard.ClipboardCanBePastedAsText() Then
            Return False
        End If

        Dim elapsedMilliseconds = (_dateTimeProvider.Now() - _lastPaste).TotalMilliseconds
        Dim isIgnored As Boolean = elapsedMilliseconds > PasteEventTimeout
        If isIgnored Then
            Log.Info(String.Format("OnlyDirectlyAfterPaste: {0:N0}ms since paste start.", elapsedMilliseconds))
        End If
        Return isIgnored
    End Function

    Public Function Create(selection As Microsoft.Office.Interop.PowerPoint.Selection) As IContextualMenu _
        Implements IContextualMenuFactory.Create
        ' Creation is passed straight through; the paste gating applies only to
        ' CanCreateContextualMenu.
        Return _contextualMenuFactory.Create(selection)
    End Function
End Class
End Namespace
