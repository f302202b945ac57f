' Picking state of the footnote tab, in which the user designates the shape that holds footnotes
' by selecting it in PowerPoint. While active, it listens to PowerPoint window selection changes
' and to an Escape key hook. The first selection of exactly one shape with a text frame becomes
' the footnote shape: footnotes are enabled, the action is tracked, and the state returns to
' Normal. Escape or the cancel command returns to Normal without changes. The owner must call
' Deactivate before replacing this state so the handlers and hook are removed.
Option Explicit On
Option Strict On

Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.Footnotes
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.MouseAndKeyboard
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking
Imports Keys = System.Windows.Forms.Keys

Namespace PowerPoint.TOCV3.UI.UserLevelEdition
    Partial Public Class FootnotePickingViewModel
        Inherits FootnoteTabViewModelState

        Private ReadOnly _application As Application
        Private ReadOnly _escapeHook As KeyHook

        Public Sub New(application As Application, navigateTo As NavigateToDelegate)
            MyBase.New(navigateTo)
            _application = application
            ' The hook is created here but only installed in Activate.
            _escapeHook = New KeyHook(Keys.Escape)
        End Sub

        ''' <summary>
        ''' While picking, each selection change is checked and Escape cancels.
        ''' </summary>
        Public Overrides Sub Activate()
            AddHandler _application.WindowSelectionChange, AddressOf SelectionChanged
            AddHandler _escapeHook.KeyPressed, AddressOf OnEscapePressed
            _escapeHook.Hook()
        End Sub

        ''' <summary>
        ''' Undoes Activate, unhooking the key hook before detaching both handlers.
        ''' </summary>
        Public Overrides Sub Deactivate()
            _escapeHook.UnHook()
            RemoveHandler _escapeHook.KeyPressed, AddressOf OnEscapePressed
            RemoveHandler _application.WindowSelectionChange, AddressOf SelectionChanged
        End Sub

        ''' <summary>
        ''' The cancel flag is set to True and passed back to the key hook through ByRef.
        ''' </summary>
        Private Sub OnEscapePressed(ByRef cancel As Boolean)
            CancelPicking()
            cancel = True
        End Sub

        Public ReadOnly Property CancelPickingCommand As ICommand = New ActionCommand(Sub(parameter) CancelPicking(), True, "Footnote picking - Cancel Picking")

        Private Sub CancelPicking()
            NavigateTo(State.Normal)
        End Sub

        Private Sub SelectionChanged(selection As Selection)
            ' A wait cursor is shown while the shape is processed. Finally restores it on early
            ' Return and on exceptions.
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait

            Try
                Dim selectedShapes = selection.SaferShapes
                ' Selecting zero or several shapes, or a shape without a text frame, returns
                ' early. That skips the NavigateTo after the Try block, so picking stays active
                ' until the next selection change.
                If selectedShapes.Count <> 1 Then Return
                Dim shape = selectedShapes.First()
                If Not shape.TryHasTextFrame() Then Return
                Dim activePresentation = _application.TryGetActivePresentation()
                ' Options are read before the shape is set and are only used for the multiline or
                ' singleline label in the tracked metadata.
                Dim footnotesOptions = FootnoteOptions.GetFootnoteOptions(activePresentation)
                FootnoteModule.SetFootnotesShape(activePresentation, shape)
                FootnoteOptions.EnableFootnotes(activePresentation)
                StatsTracker.TrackSingleAction(LorviLinActions.PPTFootnoteSelectNewShape, New KeyValueMetadata(("Footnote picking", If(footnotesOptions.Multiline, "multiline", "singleline"))))
            Finally
                System.Windows.Input.Mouse.OverrideCursor = Nothing
            End Try
            ' Reached only when a shape was accepted. It ends picking, and the owner's NavigateTo
            ' deactivates this state.
            NavigateTo(State.Normal)
        End Sub

    End Class
End Namespace
